-- Starter database of PelbeTor. The build turns it into Data/PelbeTor.seed.sqlite with
-- "sqlite3 PelbeTor.seed.sqlite < PelbeTor.seed.sql"; LegacyEnvironment copies that file into
-- the data folder on the first start.
-- Exactly the thirteen tables that LegacySmoke names. Columns are in the order the windows read
-- by position (SELECT * and Item(n)). Catalogue numbers are TEXT with a decimal comma, because
-- the code writes them so and reads them with es-ES.
BEGIN;

CREATE TABLE Proyectos (
    Id_proyecto INTEGER PRIMARY KEY AUTOINCREMENT,
    id_usuario INTEGER,
    Nombredelexperimento TEXT,
    Nombredelaruta TEXT,
    Nombre TEXT,
    Fecha DATETIME,
    "1r" BLOB,
    Procs BLOB
);

-- m, n, r and the sums are written as text in the current culture (LegacyProjectStore.InsertPoint).
CREATE TABLE Puntos (
    Id_puntos INTEGER PRIMARY KEY AUTOINCREMENT,
    id_proyecto INTEGER,
    Nombrerecta TEXT,
    m TEXT, n TEXT, r TEXT, Sx TEXT, Sy TEXT, Sxx TEXT, Syy TEXT, Sxy TEXT
);

CREATE TABLE Datos (
    Id_datos INTEGER PRIMARY KEY AUTOINCREMENT,
    id_puntos INTEGER,
    G2 TEXT, I TEXT, IIo TEXT, lnIIo TEXT, Color TEXT, Leyenda TEXT, X TEXT, Dirctorio TEXT, Experimento TEXT
);

-- Results of a saved diffusion analysis (guardadoDifusion.vb). Not catalogue-bound: the code
-- stores id_patron and id_viscosidad 0 when none was chosen.
CREATE TABLE Difusion_parametros (
    Id_parametros INTEGER PRIMARY KEY AUTOINCREMENT,
    id_proyecto INTEGER,
    Secuencia TEXT,
    Forma_gradiente TEXT,
    id_patron INTEGER,
    Temperatura REAL,
    id_viscosidad INTEGER,
    Viscosidad_dinamica REAL,
    Secuencia_pulsos TEXT
);

CREATE TABLE Difusion_rectas (
    Id_rectas INTEGER PRIMARY KEY AUTOINCREMENT,
    id_proyecto INTEGER,
    Recta TEXT,
    Pendiente REAL,
    Regresion REAL,
    Nucleo TEXT, Delta_m TEXT, Delta_May TEXT, D1 TEXT, Delta_BPP TEXT, Bruker TEXT
);

CREATE TABLE Difusion_difusion (
    Id_difusion INTEGER PRIMARY KEY AUTOINCREMENT,
    id_proyecto INTEGER,
    Recta TEXT,
    Factor_correccion REAL,
    Difusion REAL,
    Ffriccion REAL
);

CREATE TABLE Difusion_tamaño_einstein (
    Id_einstein INTEGER PRIMARY KEY AUTOINCREMENT,
    id_proyecto INTEGER,
    Recta TEXT,
    Ro_esfera REAL, Ro_cilindro REAL, P REAL, a_cilindro REAL, b_cilindro REAL,
    Ro_elipsoide REAL, Q REAL, a_elipsoide REAL, b_elipsoide REAL
);

-- My.Settings.Idioma: 1 Spanish, 2 English, 3 German.
CREATE TABLE idiomas (
    idIdiomas INTEGER PRIMARY KEY AUTOINCREMENT,
    Idioma TEXT,
    Codigo TEXT
);
INSERT INTO idiomas (idIdiomas, Idioma, Codigo) VALUES
    (1, 'Español', 'es'),
    (2, 'English', 'en'),
    (3, 'Deutsch', 'de');

-- Captions per window (Objeto = form Name) and control; none shipped, so designer texts show.
CREATE TABLE lengua (
    id_lengua INTEGER PRIMARY KEY AUTOINCREMENT,
    idIdiomas INTEGER,
    Objeto TEXT,
    Control TEXT,
    Texto_base TEXT,
    Texto TEXT
);

-- Own sequences: Δ and δ are delay expressions such as D20 or P30.
CREATE TABLE misecuencia (
    id_misecuencia INTEGER PRIMARY KEY AUTOINCREMENT,
    id_usuario INTEGER,
    Nombredelasecuencia TEXT,
    DeltaMayuscula TEXT,
    DeltaMinuscula TEXT,
    Fecha DATETIME
);

-- Ctegiromagnetica: gamma in SI units, rad s-1 T-1, as nuevoNucleo asks for. The code only uses
-- the squared ratio of two nuclei. Values: R. K. Harris et al., "NMR nomenclature. Nuclear spin
-- properties and conventions for chemical shifts (IUPAC Recommendations 2001)", Pure Appl. Chem.
-- 73 (2001) 1795-1818, Table 1 (given there in 10^7 rad s-1 T-1).
CREATE TABLE Nucleos (
    ID_Nucleo INTEGER PRIMARY KEY AUTOINCREMENT,
    Nombre TEXT,
    Ctegiromagnetica TEXT
);
INSERT INTO Nucleos (ID_Nucleo, Nombre, Ctegiromagnetica) VALUES
    (1, '1H', '267522128'),
    (2, '2H', '41066279'),
    (3, '7Li', '103977013'),
    (4, '11B', '85847044'),
    (5, '13C', '67282840'),
    (6, '15N', '-27126180'),
    (7, '19F', '251814800'),
    (8, '23Na', '70808493'),
    (9, '29Si', '-53190000'),
    (10, '31P', '108394000');

-- Reference standards. Units as the diffusion window labels them: D in 10^-9 m2 s-1, Δ, δ and
-- τ BPP in ms, D1 in s, temperature in K. For STE-BPP δ is one bipolar lobe (Bruker P30), as for
-- the samples. mpatron is the slope of ln(I/I0) against G2 that the code's relation
-- (A_adir_patron.vb Timer1_Tick) gives for this D, with G in T m-1:
--   m = -(gamma * δeff)^2 * Δeff * D
--   PGSE/PGSTE, Rectangular: δeff = δ,  Δeff = Δ - δ/3
--   STE-BPP, Seno:           δeff = 2δ, Δeff = (Δ - 5/16 * 2δ - τ/2) * 4/π²
-- Δ, δ, τ and D1 are typical settings; a slope measured on the user's spectrometer, with its
-- own gradient scale, should replace m.
-- D of HDO in D2O at 298.15 K: 1.902e-9 m2 s-1, L. G. Longsworth, J. Phys. Chem. 64 (1960) 1914.
-- D of H2O at 298.15 K: 2.299e-9 m2 s-1, R. Mills, J. Phys. Chem. 77 (1973) 685; M. Holz,
-- S. R. Heil, A. Sacco, Phys. Chem. Chem. Phys. 2 (2000) 4740.
CREATE TABLE Patrones (
    id_patron INTEGER PRIMARY KEY AUTOINCREMENT,
    ID_Nucleo INTEGER,
    Dpatron TEXT,
    mpatron TEXT,
    DeltaMpatron TEXT,
    Deltamipatron TEXT,
    rpatron TEXT,
    D1patron TEXT,
    Nucleo TEXT,
    Ctegiromagnetica TEXT,
    Secuenciadepulsos TEXT,
    Formagradientepulso TEXT,
    Temperatura TEXT,
    DeltamipatronBPP TEXT,
    Nombre TEXT
);
INSERT INTO Patrones VALUES
    (1, 1, '1,902', '-21,907', '100', '1', '0,9999', '20', '1H', '267522128', 'STE-BPP', 'Seno', '298,15', '0,2', 'HDO en D2O'),
    (2, 1, '2,299', '-18,325', '50', '1,5', '0,9999', '20', '1H', '267522128', 'PGSE/PGSTE', 'Rectangular', '298,15', '0', 'H2O');

-- Viscosity η in Pa s as calcularradioatomico evaluates it (cPar_metrosDifusi_n.vb):
--   η = 10^x * 10^-3, with Tipo_ecuacion 0: x = A*T^B, 1: x = A + B/T, 2: x = A + B/T + C*T + D*T²
-- ("Base decimal"; "Base neperiana" takes e^x), that is x = log10(η / mPa s), T in K between
-- Tmin and Tmax.
--   Agua (H2O), equation 2: least-squares fit to the 0-100 °C viscosities of the CRC Handbook
--     of Chemistry and Physics, "Properties of water in the range 0-100 °C" (within 0.4 %);
--     0.8908 mPa s at 298.15 K (published 0.890).
--   D2O, equation 2: fit to η_D2O(T) = (M_D2O/M_H2O)^1/2 * η_H2O(T - 6.498 K) (C. H. Cho et al.,
--     J. Phys. Chem. B 103 (1999) 1991) with the water equation above; 1.0995 mPa s at 298.15 K
--     (measured 1.095, J. R. Hardy, R. L. Cottington, J. Res. NBS 42 (1949) 573).
--   CDCl3, DMSO-d6, CD3OD, equation 1 (Andrade) through the CRC Handbook "Viscosity of liquids"
--     values of the protio solvents (the deuteration effect, a few per cent, is not included):
--     chloroform 0.700 (0 °C) and 0.537 (25 °C); DMSO 1.987 (25 °C) and 1.290 (50 °C);
--     methanol 0.793 (0 °C) and 0.544 (25 °C) mPa s.
CREATE TABLE Viscosidad (
    id_viscosidad INTEGER PRIMARY KEY AUTOINCREMENT,
    Nombre TEXT,
    A TEXT,
    B TEXT,
    C TEXT,
    D TEXT,
    Tmin TEXT,
    Tmax TEXT,
    Tipo_ecuacion INTEGER,
    Base TEXT
);
INSERT INTO Viscosidad VALUES
    (1, 'Agua (H2O)', '-24,699813', '3370,5418', '0,061646383', '-0,000056642220', '273,15', '373,15', 2, 'Base decimal'),
    (2, 'D2O', '-26,433998', '3657,0592', '0,065195640', '-0,000058820330', '283,15', '368,15', 2, 'Base decimal'),
    (3, 'CDCl3', '-1,5278679', '375,02563', '0', '0', '273,15', '323,15', 1, 'Base decimal'),
    (4, 'DMSO-d6', '-2,1268252', '723,02062', '0', '0', '293,15', '323,15', 1, 'Base decimal'),
    (5, 'CD3OD (metanol-d4)', '-2,0527064', '533,18322', '0', '0', '273,15', '323,15', 1, 'Base decimal');

COMMIT;
