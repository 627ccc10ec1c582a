"""PelbeTor geometry engine: reads one JSON request on stdin and writes one JSON reply on stdout.

{smiles}                  -> canonical smiles, hull volume, Perrin factor, donors, conformers
{action:"view3d", smiles} -> atoms and bonds of one embedded conformer
{action:"depict", smiles} -> PNG of the structure formula (base64)
Input RDKit cannot parse gives ok false with code "invalid_smiles".
"""
import base64
import json
import sys

import numpy as np
from rdkit import Chem, rdBase
from rdkit.Chem import AllChem, rdMolDescriptors
from rdkit.Chem.Draw import rdMolDraw2D
from scipy.spatial import ConvexHull

CONFORMERS = 10
METHOD = "RDKit %s ETKDGv3 + MMFF94" % rdBase.rdkitVersion


class Failure(Exception):
    def __init__(self, code, error):
        super().__init__(error)
        self.code = code


def embed(mol, count):
    """Adds hydrogens and embeds up to count optimised conformers (fixed seed, so replies repeat)."""
    mol = Chem.AddHs(mol)
    params = AllChem.ETKDGv3()
    params.randomSeed = 61453
    ids = list(AllChem.EmbedMultipleConfs(mol, count, params))
    if not ids:
        raise Failure("embedding_failed", "RDKit could not embed a 3D conformer.")
    if AllChem.MMFFHasAllMoleculeParams(mol):
        AllChem.MMFFOptimizeMoleculeConfs(mol)
    else:
        AllChem.UFFOptimizeMoleculeConfs(mol)
    return mol, ids


def sphere(n=60):
    """Evenly spread points on the unit sphere (Fibonacci lattice)."""
    i = np.arange(n) + 0.5
    z = 1 - 2 * i / n
    r = np.sqrt(1 - z * z)
    phi = np.pi * (1 + 5 ** 0.5) * i
    return np.column_stack((r * np.cos(phi), r * np.sin(phi), z))


def perrin(points):
    """f0/f of the ellipsoid with the points' axis ratios (Perrin 1934): 1 for a sphere, below 1 otherwise."""
    a1, a2, a3 = np.sqrt(np.sort(np.linalg.eigvalsh(np.cov(points.T)))[::-1])
    prolate = a1 / a2 >= a2 / a3
    p = a1 / np.sqrt(a2 * a3) if prolate else np.sqrt(a1 * a2) / a3
    if p < 1 + 1e-9:
        return 1.0
    s = np.sqrt(p * p - 1)
    ratio = s / (p ** (1 / 3) * np.log(p + s)) if prolate else s / (p ** (2 / 3) * np.arctan(s))
    return float(min(1.0, 1 / ratio))


def describe(mol):
    """Hull volume of the van der Waals spheres and Perrin factor, averaged over the conformers."""
    warnings = []
    if len(Chem.GetMolFrags(mol)) > 1:
        warnings.append("Several components; they are treated as one rigid body.")
    mol, ids = embed(mol, CONFORMERS)
    if len(ids) < CONFORMERS:
        warnings.append("Only %d of %d conformers could be embedded." % (len(ids), CONFORMERS))
    table = Chem.GetPeriodicTable()
    radii = np.array([table.GetRvdw(a.GetAtomicNum()) for a in mol.GetAtoms()])
    unit = sphere()
    volumes, factors = [], []
    for cid in ids:
        centres = mol.GetConformer(cid).GetPositions()
        points = (centres[:, None, :] + radii[:, None, None] * unit[None]).reshape(-1, 3)
        volumes.append(ConvexHull(points).volume)
        factors.append(perrin(points))
    return {
        "source": "%s, %d conformers, convex hull of van der Waals spheres" % (METHOD, len(ids)),
        "hullVolumeA3": round(float(np.mean(volumes)), 3),
        "perrinFactor": round(float(np.mean(factors)), 5),
        "donorCount": rdMolDescriptors.CalcNumLipinskiHBD(mol),  # N-H and O-H hydrogens
        "conformerCount": len(ids),
        "warnings": warnings,
    }


def view3d(mol):
    mol, ids = embed(mol, 1)
    positions = mol.GetConformer(ids[0]).GetPositions()
    atoms = [{"element": a.GetSymbol(), "x": float(x), "y": float(y), "z": float(z),
              "charge": a.GetFormalCharge(), "isotope": a.GetIsotope()}
             for a, (x, y, z) in zip(mol.GetAtoms(), positions)]
    bonds = [{"a": b.GetBeginAtomIdx(), "b": b.GetEndAtomIdx(), "order": b.GetBondTypeAsDouble()}
             for b in mol.GetBonds()]
    return {"atoms": atoms, "bonds": bonds, "method": METHOD}


def depict(mol):
    drawer = rdMolDraw2D.MolDraw2DCairo(320, 220)
    rdMolDraw2D.PrepareAndDrawMolecule(drawer, mol)
    drawer.FinishDrawing()
    return {"pngBase64": base64.b64encode(drawer.GetDrawingText()).decode("ascii")}


def answer(request):
    smiles = request.get("smiles") if isinstance(request, dict) else None
    if not isinstance(smiles, str) or not smiles.strip():
        raise Failure("invalid_request", "The request names no SMILES.")
    mol = Chem.MolFromSmiles(smiles)
    if mol is None or mol.GetNumAtoms() == 0:
        raise Failure("invalid_smiles", "RDKit could not parse this SMILES.")
    action = {None: describe, "view3d": view3d, "depict": depict}.get(request.get("action"))
    if action is None:
        raise Failure("invalid_request", "Unknown action.")
    return dict(ok=True, smiles=Chem.MolToSmiles(mol), **action(mol))


def main():
    rdBase.DisableLog("rdApp.*")
    try:
        reply = answer(json.loads(sys.stdin.buffer.read().decode("utf-8")))
    except Failure as failure:
        reply = {"ok": False, "code": failure.code, "error": str(failure)}
    except Exception as error:  # reported to the caller as a failed geometry
        reply = {"ok": False, "code": "geometry_failed", "error": str(error)}
    sys.stdout.write(json.dumps(reply))
    return 0 if reply["ok"] else 1


if __name__ == "__main__":
    sys.exit(main())
