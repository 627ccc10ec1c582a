/*
 * Turns a SMILES string into a compound with 3D shape descriptors. It prefers a unique catalogue
 * entry and otherwise asks predict.py, an external Python script in the model folder. ResolveAsync
 * validates the input and checks the catalogue, and only a miss starts Generate on a worker
 * thread. Generate, View3DAsync and DepictAsync all go through Request, which picks an
 * interpreter, starts one process per call, writes a JSON request to its standard input and parses
 * the JSON reply into Wire. Generate then checks the descriptors and looks the returned SMILES up
 * in the catalogue again, so a match yields the catalogue entry.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Script.Serialization;

using PelbeTor.Shared;

namespace PelbeTor.Core;

public static class FrameworkMoleculePath
{
    public static string Extended(string path) => SqliteLibraryPath.ExtendedPath(path);
    public static string ReadOnlyUri(string path) => SqliteLibraryPath.ReadOnlyDataSource(path);
}

public sealed class FrameworkCatalogWire
{
    public int SchemaVersion { get; set; }
    public double Kappa { get; set; }
    public DiffusionCompound[] Molecules { get; set; } = Array.Empty<DiffusionCompound>();
    public DiffusionSolvent[] Solvents { get; set; } = Array.Empty<DiffusionSolvent>();

    /// <summary>Missing lists become empty, which Load then refuses.</summary>
    public SmallMoleculeDiffusionCatalog ToCatalog() => new()
    {
        SchemaVersion = SchemaVersion,
        Kappa = Kappa,
        Molecules = Molecules ?? [],
        Solvents = Solvents ?? []
    };
}

/// <summary>How to start predict.py: the interpreter runs the script from the model folder.
/// Nothing is held, so Dispose has nothing to release.</summary>
public sealed class GeometryRuntimeLaunch : IDisposable
{
    public string Executable { get; }
    public string[] Arguments { get; }
    public string WorkingDirectory { get; }

    private GeometryRuntimeLaunch(string executable, string[] arguments, string folder)
    {
        Executable = executable; Arguments = arguments; WorkingDirectory = folder;
    }

    /// <summary>
    /// Resolves the folder to an absolute path, so the script argument and the working directory
    /// agree whatever the current directory is.
    /// </summary>
    public static GeometryRuntimeLaunch Create(string interpreter, string modelFolder)
    {
        var folder = Path.GetFullPath(modelFolder);
        // -B keeps the model folder free of bytecode caches.
        return new GeometryRuntimeLaunch(interpreter, ["-B", Path.Combine(folder, "predict.py")], folder);
    }

    public void Dispose() { }
}

public sealed class FrameworkGeometry
{
    public DiffusionCompound Compound { get; }
    public string[] Warnings { get; }
    public bool FromArchive { get; }

    private FrameworkGeometry(DiffusionCompound compound, string[] warnings, bool archived)
    {
        Compound = compound; Warnings = warnings; FromArchive = archived;
    }

    /// <summary>
    /// Cancellation and input are checked synchronously, so those errors throw before any task
    /// exists. Input that is empty, longer than 4096 characters or has inner whitespace (for
    /// example "CCO ethanol") is refused. A unique catalogue hit returns a finished task with no
    /// warnings and FromArchive true, and no process starts.
    /// </summary>
    public static Task<FrameworkGeometry> ResolveAsync(
        SmallMoleculeDiffusionCatalog catalog, string input, string modelFolder,
        CancellationToken token)
    {
        var smiles = input.Trim();
        token.ThrowIfCancellationRequested();
        if (smiles.Length == 0 || smiles.Length > 4096 || smiles.Any(char.IsWhiteSpace))
            throw new StructureDiffusionException("invalid_input", "Enter one SMILES without comments.");
        var exact = catalog.FindUniqueStructure(smiles);
        return exact is null
            ? Task.Run(() => Generate(catalog, smiles, modelFolder, token), token)
            : Task.FromResult(new FrameworkGeometry(exact, [], true));
    }

    /// <summary>
    /// The interpreter is chosen in this order: runtime\python.exe under the model folder, then the
    /// PELBETOR_CHEM_PYTHON variable (used as given, without an existence check), then a venv under
    /// local application data, and finally the bare name python.
    /// </summary>
    static string Interpreter(string folder)
    {
        var bundled = Path.Combine(folder, "runtime", "python.exe");
        if (File.Exists(FrameworkMoleculePath.Extended(bundled))) return bundled;
        var env = Environment.GetEnvironmentVariable("PELBETOR_CHEM_PYTHON");
        if (!String.IsNullOrWhiteSpace(env)) return env;
        var local = Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "PelbeTor", "SmallMoleculeDiffusion", "venv", "Scripts", "python.exe");
        return File.Exists(local) ? local : "python";
    }

    /// <summary>Full 3D molecule for the "click to view 3D" interaction.</summary>
    public static Task<Wire> View3DAsync(string smiles, string modelFolder, CancellationToken token) =>
        Task.Run(() => Request(modelFolder, new { action = "view3d", smiles }, token), token);

    /// <summary>PNG of the molecule's structure formula.</summary>
    public static Task<Wire> DepictAsync(string smiles, string modelFolder, CancellationToken token) =>
        Task.Run(() => Request(modelFolder, new { action = "depict", smiles }, token), token);

    /// <summary>
    /// Sends only the SMILES. A reply is rejected if it lacks a SMILES or source, has a volume or
    /// Perrin factor that is non-positive or infinite, has a Perrin factor above 1 beyond a 1e-6
    /// tolerance, has an absent or negative donor count, or has no conformers.
    /// </summary>
    static FrameworkGeometry Generate(
        SmallMoleculeDiffusionCatalog catalog, string smiles, string modelFolder, CancellationToken token)
    {
        var wire = Request(modelFolder, new { smiles }, token);
        if (String.IsNullOrWhiteSpace(wire.smiles) || String.IsNullOrWhiteSpace(wire.source)
            || !Finite(wire.hullVolumeA3) || !Finite(wire.perrinFactor)
            || wire.perrinFactor > 1.000001 || wire.donorCount is not >= 0
            || wire.conformerCount is not > 0)
            throw new InvalidDataException("Incomplete 3D descriptors.");
        // The lookup uses the SMILES the engine returned, not the input. A unique hit replaces the
        // computed descriptors with the catalogue entry and sets FromArchive to true.
        var match = catalog.FindUniqueStructure(wire.smiles);
        var warnings = wire.warnings?.ToList() ?? [];
        if (catalog.HasAmbiguousStructure(wire.smiles))
            warnings.Add("Several catalogue entries share this graph; no catalogue identity was assigned.");
        // With no unique match, a compound is built from the engine's values, and the returned
        // SMILES serves as its name and canonical form.
        return new FrameworkGeometry(match ?? new DiffusionCompound
        {
            Name = wire.smiles,
            Smiles = wire.smiles,
            CanonicalSmiles = wire.smiles,
            Source = wire.source,
            HullVolumeA3 = wire.hullVolumeA3.Value,
            PerrinFactor = wire.perrinFactor.Value,
            DonorCount = wire.donorCount.Value
        }, warnings.ToArray(), match is not null);
    }

    /// <summary>
    /// Quotes one argument by the Windows command-line rules, where backslashes matter only before
    /// a quote or the closing quote. A run of backslashes before a quote is doubled and then gets
    /// one escaping backslash, and trailing backslashes are doubled. For example, C:\dir\ becomes
    /// "C:\dir\\" and a"b becomes "a\"b".
    /// </summary>
    static string QuoteArgument(string value)
    {
        var builder = new StringBuilder().Append('"'); int slashes = 0;
        foreach (var c in value)
        {
            if (c == '\\') slashes++;
            else { if (c == '"') builder.Append('\\', 2 * slashes + 1); else builder.Append('\\', slashes); builder.Append(c); slashes = 0; }
        }
        return builder.Append('\\', 2 * slashes).Append('"').ToString();
    }

    /// <summary>
    /// Each call starts and ends its own process. The serialised request is the whole of standard
    /// input, and one JSON object is expected on standard output.
    /// </summary>
    static Wire Request(string modelFolder, object request, CancellationToken token)
    {
        var script = Path.Combine(Path.GetFullPath(modelFolder), "predict.py");
        if (!File.Exists(FrameworkMoleculePath.Extended(script))) throw new FileNotFoundException("Missing predict.py", script);
        using var execution = GeometryRuntimeLaunch.Create(Interpreter(modelFolder), modelFolder);
        using var proc = new Process();
        proc.StartInfo = new ProcessStartInfo(execution.Executable)
        {
            Arguments = string.Join(" ", execution.Arguments.Select(QuoteArgument)),
            WorkingDirectory = execution.WorkingDirectory,
            UseShellExecute = false,
            CreateNoWindow = true,
            RedirectStandardInput = true,
            RedirectStandardOutput = true,
            RedirectStandardError = true,
            StandardOutputEncoding = new UTF8Encoding(false),
            StandardErrorEncoding = new UTF8Encoding(false)
        };
        // Keep the engine's numeric libraries single-threaded.
        foreach (var variable in new[] { "OPENBLAS_NUM_THREADS", "OMP_NUM_THREADS", "MKL_NUM_THREADS" })
            proc.StartInfo.EnvironmentVariables[variable] = "1";
        token.ThrowIfCancellationRequested();
        try { proc.Start(); }
        catch (System.ComponentModel.Win32Exception)
        {
            throw new StructureDiffusionException("missing_dependencies",
                "The bundled RDKit geometry engine could not be started.");
        }
        // Registered after Start, so the kill always has a process to act on; the catch clauses
        // absorb the case where the process has already exited.
        using var cancellation = token.Register(() =>
        {
            try { if (!proc.HasExited) proc.Kill(); }
            catch (InvalidOperationException) { }
            catch (System.ComponentModel.Win32Exception) { }
        });
        try
        {
            // Both readers start before stdin is written, so the engine cannot stall on a full
            // output pipe while this side is still writing.
            var stdoutTask = proc.StandardOutput.ReadToEndAsync();
            var stderrTask = proc.StandardError.ReadToEndAsync();
            var json = new JavaScriptSerializer();
            var bytes = Encoding.UTF8.GetBytes(json.Serialize(request));
            // Disposing the stream closes stdin, which gives the script its end of input.
            using (var input = proc.StandardInput.BaseStream) input.Write(bytes, 0, bytes.Length);
            // Waits up to 120000 ms (two minutes) for the process to exit; on timeout the finally
            // block kills it.
            if (!proc.WaitForExit(120000)) throw new StructureDiffusionException("timeout", "Structure calculation timed out.");
            token.ThrowIfCancellationRequested();
            // After exit, the readers get 2000 ms more to drain the pipes.
            if (!Task.WaitAll([stdoutTask, stderrTask], 2000)) throw new IOException("Incomplete structure engine response.");
            var text = stdoutTask.Result;
            if (text.Length == 0) throw new StructureDiffusionException("missing_dependencies", "Local geometry engine returned no result.");
            var wire = json.Deserialize<Wire>(text);
            // A reply is accepted only when ok is true and the exit code is 0. Otherwise the
            // script's own code and message are passed on, with geometry_failed and "No geometry."
            // used when the reply has none.
            if (wire is not { ok: true } || proc.ExitCode != 0)
                throw new StructureDiffusionException(wire?.code ?? "geometry_failed", wire?.error ?? "No geometry.");
            return wire;
        }
        catch (IOException) when (token.IsCancellationRequested)
        {
            // A pipe broken by the cancellation kill surfaces as an IOException and is reported as
            // cancellation instead.
            throw new OperationCanceledException(token);
        }
        finally
        {
            // Never leave the child process running after the call returns.
            try { if (!proc.HasExited) proc.Kill(); }
            catch (InvalidOperationException) { }
            catch (System.ComponentModel.Win32Exception) { }
        }
    }

    /// <summary>
    /// Besides finiteness, this requires the value to be present and strictly positive. Null, 0 and
    /// negative values fail, and NaN fails the &gt; 0 test.
    /// </summary>
    internal static bool Finite(double? value) =>
        value is { } x && x > 0 && !double.IsInfinity(x);

    public sealed class Atom
    {
        public string element { get; set; }
        public double x { get; set; }
        public double y { get; set; }
        public double z { get; set; }
        public int charge { get; set; }
        public int isotope { get; set; }
    }
    public sealed class Bond { public int a { get; set; } public int b { get; set; } public double order { get; set; } }
    /// <summary>
    /// The lower-case property names mirror the JSON keys of the script's reply. Nullable numbers
    /// let a missing key be told apart from zero.
    /// </summary>
    public sealed class Wire
    {
        public bool ok { get; set; } public string code { get; set; } public string error { get; set; }
        public string smiles { get; set; } public string pngBase64 { get; set; } public string method { get; set; }
        public Atom[] atoms { get; set; } public Bond[] bonds { get; set; }
        public string source { get; set; }
        public double? hullVolumeA3 { get; set; }
        public double? perrinFactor { get; set; }
        public int? donorCount { get; set; }
        public int? conformerCount { get; set; }
        public string[] warnings { get; set; }
    }
}
