/*
 * Immutable records for a catalogued molecule's shape descriptors and for a temperature–viscosity
 * reading, each carrying the source it came from.
 */
using System;

namespace PelbeTor.Core;

public sealed record DiffusionCompound
{
    public required string Name { get; init; }
    public required string Smiles { get; init; }
    public string CanonicalSmiles { get; init; } = "";
    public string StructureNote { get; init; } = "";
    public required double HullVolumeA3 { get; init; }
    public required double PerrinFactor { get; init; }
    public required int DonorCount { get; init; }
    public string[] Aliases { get; init; } = Array.Empty<string>();
    public required string Source { get; init; }
}

public sealed record DiffusionViscosityPoint(double TemperatureK, double ViscosityMpaS, string Source)
{
    /// <summary>
    /// The parameterless form sets both numbers to NaN and the source to empty, so an unset point
    /// can be recognised.
    /// </summary>
    public DiffusionViscosityPoint() : this(double.NaN, double.NaN, "")
    {
    }
}
