/*
 * Holds one solvent's diffusion parameters as an immutable record. Required members must be set in
 * the object initializer, while the nullable ones may be left unset.
 */
namespace PelbeTor.Core;

public sealed record DiffusionSolvent
{
    public required string Id { get; init; }
    public required double VolumeA3 { get; init; }
    public required double ReferenceTemperatureK { get; init; }
    public required double ViscosityMpaS { get; init; }
    public required string ParameterKind { get; init; }
    public string? ParameterSourceId { get; init; }
    public required double SlipLengthA { get; init; }
    public required double DonorVolumeA3 { get; init; }
    public required string ViscosityLaw { get; init; }
    public double? ActivationEnergyJMol { get; init; }
    public double? MinTemperatureK { get; init; }
    public double? MaxTemperatureK { get; init; }
    public double[]? ViscosityCoefficients { get; init; }
    public string? ViscosityCurveSource { get; init; }
    /// <summary>
    /// Defaults to an empty array rather than null, so callers can enumerate it without a null
    /// check when no points are supplied.
    /// </summary>
    public DiffusionViscosityPoint[] ViscosityPoints { get; init; } = [];
    public required string Source { get; init; }
}
