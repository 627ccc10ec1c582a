/*
 * Defines a positional record for a structure diffusion result and an ArgumentException subtype
 * that adds a code string.
 */
using System;

namespace PelbeTor.Core;

public sealed record StructureDiffusionResult(
    double DM2S,
    double ViscosityMpaS,
    string Mode,
    string ViscositySource,
    string ViscosityEvidence,
    double HullVolumeA3,
    double PerrinFactor,
    int DonorCount,
    double HydrodynamicVolumeA3,
    double EquivalentRadiusA,
    double MicrofrictionFactor,
    double SlipFactor);

public sealed class StructureDiffusionException(string code, string message) : ArgumentException(message)
{
    /// <summary>
    /// Set once from the constructor parameter and read-only afterwards.
    /// </summary>
    public string Code { get; } = code;
}
