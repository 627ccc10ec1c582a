/*
 * Exercises the diffusion catalogue and the structure engine: a catalogued prediction in water, an
 * uncatalogued SMILES resolved and predicted, an engine error code, and a depiction reply. The
 * catalogue, model folder and water solvent are static, loaded once and shared by every test.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using PelbeTor.Core;
using Xunit;

public class SmallMoleculeDiffusionTests
{
    // The model folder and catalogue come beside the test assembly through the project reference.
    static readonly string Model = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmallMoleculeDiffusion");
    static readonly SmallMoleculeDiffusionCatalog Catalog = SmallMoleculeDiffusionCatalog.Load(Path.Combine(Model, "data", "catalog.json"));
    /// <summary>
    /// Single throws unless exactly one solvent has this id, which fails the class's type
    /// initialization.
    /// </summary>
    static readonly DiffusionSolvent Water = Catalog.Solvents.Single(s => s.Id == "water");

    static SmallMoleculeDiffusionTests()
    {
        // Debian's python3 has python3-rdkit; the "python" on PATH may not.
        if (Environment.GetEnvironmentVariable("PELBETOR_CHEM_PYTHON") is null && File.Exists("/usr/bin/python3"))
            Environment.SetEnvironmentVariable("PELBETOR_CHEM_PYTHON", "/usr/bin/python3");
    }

    [Fact]
    public void SucroseInWaterIsWithinFivePercentOfGostingAndMorris()
    {
        var d = Catalog.Predict(Catalog.Molecules.Single(m => m.Name == "sucrose"), Water, 298.15).DM2S;
        // Accepts 4.9647e-10 to 5.4873e-10, five percent either side.
        Assert.InRange(d, 0.95 * 5.226e-10, 1.05 * 5.226e-10);
    }

    [Fact]
    public async Task EngineDescribesAnUncataloguedSmiles()
    {
        // Acetic acid in non-canonical order, so the check below sees the engine rewrite it.
        var g = await FrameworkGeometry.ResolveAsync(Catalog, "OC(C)=O", Model, CancellationToken.None);
        Assert.False(g.FromArchive);
        Assert.Equal("CC(=O)O", g.Compound.Smiles);
        Assert.InRange(g.Compound.HullVolumeA3, 50, 120);
        Assert.InRange(g.Compound.PerrinFactor, 0.5, 1);
        Assert.Equal(1, g.Compound.DonorCount);
        Assert.InRange(Catalog.Predict(g.Compound, Water, 298.15).DM2S, 0.8e-9, 1.6e-9);
    }

    [Fact]
    public async Task UnparsableSmilesGivesTheEngineCode()
    {
        var e = await Assert.ThrowsAsync<StructureDiffusionException>(
            () => FrameworkGeometry.ResolveAsync(Catalog, "C1CC", Model, CancellationToken.None));
        Assert.Equal("invalid_smiles", e.Code);
    }

    [Fact]
    public async Task DepictReturnsAPng()
    {
        var reply = await FrameworkGeometry.DepictAsync("c1ccccc1", Model, CancellationToken.None);
        // Compares the first four decoded bytes with the start of the PNG signature.
        Assert.Equal(new byte[] { 0x89, 0x50, 0x4E, 0x47 }, Convert.FromBase64String(reply.pngBase64).Take(4));
    }
}
