/*
 * Loads a versioned JSON catalogue of compounds and solvents and predicts translational diffusion
 * coefficients from it. The catalogue path comes from ApplicationCatalogPath, and Load parses,
 * validates and hashes that file. FindUniqueStructure resolves a SMILES string to at most one
 * compound. Predict checks the descriptors, picks a parameter model, obtains a viscosity through
 * ViscosityAt and hands everything to SmallMoleculeEquations.DiffusionTerms, which applies a
 * Stokes–Einstein form scaled by Kappa, rotation, Perrin and slip factors.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Web.Script.Serialization;

namespace PelbeTor.Core;

/// <summary>The versioned small-molecule diffusion catalogue and its prediction route.</summary>
public sealed class SmallMoleculeDiffusionCatalog
{
    public required int SchemaVersion { get; init; }
    /// <summary>
    /// Load rejects zero, negative or non-finite values; DiffusionTerms multiplies its result by
    /// this value.
    /// </summary>
    public required double Kappa { get; init; }
    public required IReadOnlyList<DiffusionCompound> Molecules { get; init; }
    public required IReadOnlyList<DiffusionSolvent> Solvents { get; init; }
    /// <summary>
    /// Stays empty for instances not built by Load, which fills it with the lowercase hex SHA-256
    /// of the raw file bytes.
    /// </summary>
    public string CatalogSha256 { get; private set; } = "";

    /// <summary>Resolves the single catalogue used by the application: an
    /// absolute path from the PELBETOR_MOLECULE_CATALOG environment variable
    /// or from the catalog.path pointer file in LocalApplicationData wins,
    /// otherwise the bundled path is used.</summary>
    public static string ApplicationCatalogPath(string bundledPath)
    {
        // The environment variable takes precedence, and the pointer file is read only when the
        // variable is unset or blank.
        string configured = Environment.GetEnvironmentVariable("PELBETOR_MOLECULE_CATALOG") ?? "";
        if (string.IsNullOrWhiteSpace(configured))
        {
            string pointer = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "PelbeTor",
                "SmallMoleculeDiffusion",
                "catalog.path");
            if (!File.Exists(pointer)) return bundledPath;
            // Trim removes the trailing newline that a text pointer file usually ends with.
            configured = File.ReadAllText(pointer).Trim();
        }
        string? root = Path.GetPathRoot(configured);
        // On Windows, a root shorter than three characters is drive-relative or
        // current-drive-relative, such as "C:" from "C:data\x.json" or "\" from "\x.json", so it
        // is rejected like a purely relative path with an empty root.
        if (string.IsNullOrEmpty(root) ||
            Path.DirectorySeparatorChar == '\\' && root.Length < 3)
            throw new InvalidDataException("The shared molecular catalogue requires an absolute file path.");
        return Path.GetFullPath(configured);
    }

    public static SmallMoleculeDiffusionCatalog LoadApplicationCatalog(string bundledPath) =>
        Load(ApplicationCatalogPath(bundledPath));

    public static SmallMoleculeDiffusionCatalog Load(string path)
    {
        // The bytes are read once and used for both parsing and hashing, so the digest always
        // describes exactly the content that was deserialized.
        byte[] bytes = File.ReadAllBytes(path);
        using var stream = new MemoryStream(bytes, writable: false);
        using var reader = new StreamReader(stream);
        var catalog = new JavaScriptSerializer().Deserialize<FrameworkCatalogWire?>(reader.ReadToEnd())?.ToCatalog();
        // Only schema version 1 is accepted, and a catalogue with no molecules or no solvents is
        // refused.
        if (catalog is null || catalog.SchemaVersion != 1 || !Positive(catalog.Kappa) ||
            catalog.Molecules is not { Count: > 0 } || catalog.Solvents is not { Count: > 0 })
            throw new InvalidDataException("Invalid small-molecule diffusion catalog.");
        using var sha256 = SHA256.Create();
        // The 32-byte digest becomes 64 lowercase hex characters once the dashes are removed.
        catalog.CatalogSha256 = BitConverter.ToString(sha256.ComputeHash(bytes)).Replace("-", "")
            .ToLowerInvariant();
        return catalog;
    }

    /// <summary>SMILES is only a handle, never a stable identifier. A match is
    /// accepted only for a single-component input that matches exactly one
    /// catalogue entry whose canonical SMILES no other entry shares.</summary>
    public DiffusionCompound? FindUniqueStructure(string smiles)
    {
        // A '.' separates disconnected components in SMILES, so mixtures and salts are refused
        // outright.
        if (string.IsNullOrWhiteSpace(smiles) || smiles.IndexOf('.') >= 0) return null;
        // Comparison is exact and ordinal against either the stored or the canonical string;
        // Take(2) is enough to tell one match from several.
        var exact = Molecules.Where(m => m.Smiles == smiles || m.CanonicalSmiles == smiles).Take(2).ToArray();
        if (exact.Length != 1 || string.IsNullOrEmpty(exact[0].CanonicalSmiles)) return null;
        // An entry matched through its raw SMILES is still refused if another entry shares its
        // canonical SMILES.
        return HasAmbiguousStructure(exact[0].CanonicalSmiles) ? null : exact[0];
    }

    /// <summary>
    /// True when two or more entries carry this canonical string.
    /// </summary>
    public bool HasAmbiguousStructure(string canonicalSmiles) =>
        Molecules.Where(m => m.CanonicalSmiles == canonicalSmiles).Skip(1).Any();

    private static bool Finite(double value) => !double.IsNaN(value) && !double.IsInfinity(value);
    private static bool Positive(double value) => Finite(value) && value > 0;
    /// <summary>
    /// Temperatures within 1e-7 K count as equal, so tabulated lookups tolerate rounding in the
    /// input.
    /// </summary>
    private static bool SameTemperature(double first, double second) => Math.Abs(first - second) < 1e-7;

    private static (double ViscosityMpaS, string Source, string? Citation)
        ViscosityAt(DiffusionSolvent solvent, double temperature, double? manual)
    {
        // A user-supplied viscosity wins over every catalogue source and is used at any
        // temperature.
        if (manual is double eta)
        {
            if (!Positive(eta)) throw new StructureDiffusionException("invalid_viscosity", "Viscosity must be finite and positive (mPa·s).");
            return (eta, "user", null);
        }
        if (SameTemperature(temperature, solvent.ReferenceTemperatureK))
            return (solvent.ViscosityMpaS, "tabulated", solvent.Source);
        foreach (var point in solvent.ViscosityPoints)
            if (SameTemperature(temperature, point.TemperatureK))
                return (point.ViscosityMpaS, "tabulated", point.Source);
        if (solvent.MinTemperatureK is double low && solvent.MaxTemperatureK is double high &&
            temperature >= low && temperature <= high)
        {
            // The curves apply only inside the inclusive [MinTemperatureK, MaxTemperatureK] range,
            // and only when both bounds are present.
            if (solvent.ViscosityLaw == "arrhenius" && solvent.ActivationEnergyJMol is double energy && Positive(energy))
            {
                return (SmallMoleculeEquations.ArrheniusViscosity(
                    solvent.ViscosityMpaS, temperature, solvent.ReferenceTemperatureK, energy),
                    "arrhenius", solvent.ViscosityCurveSource);
            }
            // Exactly four coefficients are required, but only the last three are passed on as b,
            // c and d.
            if (solvent.ViscosityLaw == "handbook" && solvent.ViscosityCoefficients is { Length: 4 } c)
            {
                return (SmallMoleculeEquations.HandbookViscosity(
                    solvent.ViscosityMpaS, temperature, solvent.ReferenceTemperatureK, c[1], c[2], c[3]),
                    "handbook", solvent.ViscosityCurveSource);
            }
        }
        throw new StructureDiffusionException("viscosity_required",
            "Enter the viscosity of this solvent at the requested temperature (mPa·s).");
    }

    public StructureDiffusionResult Predict(
        DiffusionCompound compound,
        DiffusionSolvent solvent,
        double temperatureK,
        double? viscosityMpaS = null,
        string mode = "auto")
    {
        if (!Positive(temperatureK)) throw new StructureDiffusionException("invalid_temperature", "Temperature must be finite and positive (K).");
        if (!Positive(compound.HullVolumeA3) || !Positive(compound.PerrinFactor) ||
            compound.PerrinFactor > 1.000001 || compound.DonorCount < 0)
            throw new StructureDiffusionException("invalid_descriptors", "Invalid hull volume, Perrin factor or donor count.");
        if (!Positive(solvent.VolumeA3) || !Finite(solvent.SlipLengthA) || solvent.SlipLengthA < 0 ||
            !Finite(solvent.DonorVolumeA3) || solvent.DonorVolumeA3 < 0 ||
            solvent.ParameterKind is not ("geometry" or "fitted" or "transferred"))
            throw new InvalidDataException("Invalid solvent parameters.");
        // "geometry" forces the geometry model, "auto" follows the solvent, and "calibrated" is
        // allowed only for fitted or transferred solvents.
        string model = mode switch
        {
            "geometry" => "geometry",
            "auto" => solvent.ParameterKind,
            "calibrated" when solvent.ParameterKind != "geometry" => solvent.ParameterKind,
            _ => throw new StructureDiffusionException("invalid_model", "The selected parameters are unavailable for this solvent.")
        };
        var viscosity = ViscosityAt(solvent, temperatureK, viscosityMpaS);
        // Catalogue viscosities returned by ViscosityAt are not range-checked there, and a curve
        // can overflow, so the value is checked again here.
        if (!Positive(viscosity.ViscosityMpaS)) throw new InvalidDataException("Invalid solvent viscosity.");
        // The geometry model passes zero slip length and donor volume, which gives a slip factor
        // of 1 and an effective volume equal to the hull volume.
        var terms = SmallMoleculeEquations.DiffusionTerms(Kappa, temperatureK, viscosity.ViscosityMpaS, compound.HullVolumeA3,
            compound.PerrinFactor, compound.DonorCount, solvent.VolumeA3,
            model == "geometry" ? 0.0 : solvent.SlipLengthA,
            model == "geometry" ? 0.0 : solvent.DonorVolumeA3);
        // This also catches NaN or infinity produced by extreme but individually valid inputs.
        if (!Positive(terms.DiffusionM2S)) throw new StructureDiffusionException("invalid_descriptors", "Inputs are outside the numerical range of the model.");
        return new StructureDiffusionResult(
            terms.DiffusionM2S, viscosity.ViscosityMpaS, model, viscosity.Source,
            viscosity.Citation, compound.HullVolumeA3, compound.PerrinFactor, compound.DonorCount,
            terms.EffectiveHullA3, terms.Radius, terms.RotationFactor, terms.SlipFactor);
    }
}

internal static class SmallMoleculeEquations
{
    /// <summary>
    /// cbrt is bound from the Windows C runtime, and the library is looked up only in the system
    /// directory.
    /// </summary>
    [System.Runtime.InteropServices.DllImport(
        "ucrtbase.dll", EntryPoint = "cbrt", CallingConvention = System.Runtime.InteropServices.CallingConvention.Cdecl)]
    [System.Runtime.InteropServices.DefaultDllImportSearchPaths(
        System.Runtime.InteropServices.DllImportSearchPath.System32)]
    private static extern double CubeRoot(double value);

    internal static double ArrheniusViscosity(
        double eta, double temperature, double reference, double energy)
    {
        // 8.314462618 is the molar gas constant in J/(mol·K). If E/R = 1000 K, T = 250 and the
        // reference is 500, the exponent is 1000 × (0.004 − 0.002) = 2, so eta is multiplied by
        // about 7.39.
        double exponent = energy / 8.314462618 * (1.0 / temperature - 1.0 / reference);
        double result = eta * Math.Exp(exponent);
        return result;
    }

    internal static double HandbookViscosity(
        double eta, double temperature, double reference, double b, double c, double d)
    {
        // Both terms vanish when the temperature equals the reference, so the curve returns eta
        // unchanged there.
        double exponent = b * (1.0 / temperature - 1.0 / reference) +
            (temperature - reference) * (c + d * (temperature + reference));
        double result = eta * Math.Pow(10, exponent);
        return result;
    }

    internal static (double DiffusionM2S, double EffectiveHullA3, double Radius,
        double RotationFactor, double SlipFactor) DiffusionTerms(
        double kappa, double temperatureK, double viscosityMpaS, double hullVolumeA3,
        double perrinFactor, double donorCount, double solventVolumeA3,
        double slipLengthA, double donorVolumeA3)
    {
        // Each donor adds donorVolumeA3 to the hull. For example, 100 Å³ with no donors stays 100
        // Å³.
        double effective = hullVolumeA3 + donorVolumeA3 * donorCount;
        // This is the radius of a sphere with the effective volume: for 100 Å³, cbrt(300/4π) ≈
        // 2.88 Å.
        double radius = CubeRoot(3.0 * effective / (4.0 * Math.PI));
        double ratio = CubeRoot(solventVolumeA3 / effective);
        // With a solvent volume equal to the effective volume, the ratio is 1 and rotation = 1.5 +
        // 0.5 = 2.0.
        double rotation = 1.5 * ratio + 1.0 / (1.0 + ratio);
        double lambdaRatio = slipLengthA / radius;
        // A zero slip length gives 1. A slip length equal to the radius gives 4/3, and the factor
        // tends toward 1.5 as the slip length grows.
        double slip = (1.0 + 3.0 * lambdaRatio) / (1.0 + 2.0 * lambdaRatio);
        // 1.380649e-23 J/K is the Boltzmann constant. The factors 1e-3 and 1e-10 convert mPa·s to
        // Pa·s and Å to m, so the result is in m²/s.
        double diffusion = kappa * 1.380649e-23 * temperatureK * rotation *
            perrinFactor * slip / (6.0 * Math.PI * (viscosityMpaS * 1e-3) * (radius * 1e-10));
        return (diffusion, effective, radius, rotation, slip);
    }

}
