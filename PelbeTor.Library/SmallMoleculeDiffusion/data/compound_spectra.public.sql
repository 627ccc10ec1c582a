-- Public reference data for SmallMoleculeWorkbench; the build turns this file into
-- compound_spectra.public.sqlite3 with the sqlite3 tool. compounds.smiles must equal the
-- catalogue's Smiles (catalog.json).
CREATE TABLE compounds(id INTEGER PRIMARY KEY, name TEXT NOT NULL, smiles TEXT NOT NULL UNIQUE);
CREATE TABLE spectra(id INTEGER PRIMARY KEY, compound_id INTEGER NOT NULL REFERENCES compounds(id),
  nucleus TEXT NOT NULL, kind TEXT NOT NULL, solvent TEXT, temperature_k REAL, frequency_mhz REAL,
  point_count INTEGER NOT NULL, source_name TEXT, source_id TEXT, source_url TEXT, license TEXT,
  source_sha256 TEXT, metadata_json TEXT);
CREATE TABLE signals(spectrum_id INTEGER NOT NULL REFERENCES spectra(id), ordinal INTEGER NOT NULL,
  ppm REAL, ppm_min REAL, ppm_max REAL, atom TEXT, multiplicity TEXT, integral REAL, amplitude REAL);
-- Axes of "trace" spectra as packed little-endian doubles (none shipped).
CREATE TABLE traces(spectrum_id INTEGER PRIMARY KEY REFERENCES spectra(id), ppm_f64 BLOB, intensity_f64 BLOB);
CREATE TABLE diffusion_reference(compound_id INTEGER NOT NULL REFERENCES compounds(id),
  source_table TEXT, source_row INTEGER, reference_kind TEXT, solvent TEXT, temperature_k REAL,
  d_reference_m2_s REAL, d_theory_printed_m2_s REAL, model_variant TEXT, source_doi TEXT);
CREATE TABLE source_links(id INTEGER PRIMARY KEY, compound_id INTEGER NOT NULL REFERENCES compounds(id),
  kind TEXT, source_name TEXT, source_id TEXT, source_url TEXT, license TEXT);

INSERT INTO compounds VALUES
 (1,'water','O'),(2,'methanol','CO'),(3,'ethanol','CCO'),(4,'acetone','CC(C)=O'),
 (5,'dimethyl sulfoxide','CS(C)=O'),(6,'urea','NC(N)=O'),(7,'glycine','NCC(=O)O'),
 (8,'beta-D-glucose','OC[C@H]1O[C@@H](O)[C@H](O)[C@@H](O)[C@@H]1O'),
 (9,'sucrose','OC[C@H]1O[C@@](CO)(O[C@H]2O[C@H](CO)[C@@H](O)[C@H](O)[C@H]2O)[C@@H](O)[C@@H]1O');

-- 1H shifts of solvents and impurities: H. E. Gottlieb, V. Kotlyar, A. Nudelman,
-- J. Org. Chem. 62, 7512-7515 (1997), Table 1 (CDCl3 against TMS; D2O).
INSERT INTO spectra(id,compound_id,nucleus,kind,solvent,temperature_k,frequency_mhz,point_count,source_name,source_id,source_url,license,metadata_json)
 SELECT column1,column2,'1H','peaks',column3,NULL,300,column4,'Gottlieb, Kotlyar & Nudelman 1997','J. Org. Chem. 62, 7512, Table 1','https://doi.org/10.1021/jo971176v','published values, cited',NULL
 FROM (VALUES (1,1,'CDCl3',1),(2,1,'D2O',1),(3,2,'CDCl3',2),(4,2,'D2O',1),(5,3,'CDCl3',3),(6,3,'D2O',2),
   (7,4,'CDCl3',1),(8,4,'D2O',1),(9,5,'CDCl3',1),(10,5,'D2O',1));
INSERT INTO signals(spectrum_id,ordinal,ppm,atom,multiplicity,integral) VALUES
 (1,1,1.56,'H2O','s',2),(2,1,4.79,'HDO','s',1),
 (3,1,3.49,'CH3','s',3),(3,2,1.09,'OH','s',1),(4,1,3.34,'CH3','s',3),
 (5,1,1.25,'CH3','t',3),(5,2,3.72,'CH2','q',2),(5,3,1.32,'OH','s',1),(6,1,1.17,'CH3','t',3),(6,2,3.65,'CH2','q',2),
 (7,1,2.17,'CH3','s',6),(8,1,2.22,'CH3','s',6),(9,1,2.62,'CH3','s',6),(10,1,2.71,'CH3','s',6);

-- Diffusion coefficients at 25 °C in water (infinite dilution; water: self-diffusion).
INSERT INTO diffusion_reference VALUES
 (1,'R. Mills, J. Phys. Chem. 77, 685 (1973)',1,'self-diffusion','water',298.15,2.299e-9,NULL,NULL,NULL),
 (6,'L. J. Gosting, D. F. Akeley, J. Am. Chem. Soc. 74, 2058 (1952)',1,'infinite dilution','water',298.15,1.382e-9,NULL,NULL,NULL),
 (7,'L. G. Longsworth, J. Am. Chem. Soc. 75, 5705 (1953)',1,'infinite dilution','water',298.15,1.064e-9,NULL,NULL,NULL),
 (8,'L. G. Longsworth, J. Am. Chem. Soc. 75, 5705 (1953)',2,'infinite dilution','water',298.15,0.673e-9,NULL,NULL,NULL),
 (9,'L. J. Gosting, M. S. Morris, J. Am. Chem. Soc. 71, 1998 (1949)',1,'infinite dilution','water',298.15,0.5226e-9,NULL,NULL,NULL);

INSERT INTO source_links(compound_id,kind,source_name,source_id,source_url,license)
 SELECT column1,'compound record','PubChem','CID '||column2,'https://pubchem.ncbi.nlm.nih.gov/compound/'||column2,'see source'
 FROM (VALUES (1,962),(2,887),(3,702),(4,180),(5,679),(6,1176),(7,750),(8,5793),(9,5988));
