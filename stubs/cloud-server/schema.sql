-- Stands for the maker's cloud database, which cannot be had: the database, the three tables and
-- the columns that MySqlCloudRepository (PELBETOR/LegacyCloud.vb) reads and writes, one
-- organisation, one active user for local use, and the service account the imported connection
-- string signs in with. Loaded once by start.sh into a new data folder.
-- df_usuarios is read by position: 0 user id, 1 organisation id, 3 user name, 4 password
-- (compared as stored, so it is kept as plain text, as the code expects), 10 MAC, 11 activado.
-- df_organizacion is read with SELECT * and by position as moduloBBDD's local profile has it
-- (14 = logo bytes). df_pathtrabajo: id, user id, path, date, written inside a transaction (InnoDB).

SET @usuario = 'usuario.local';
SET @contrasena = 'pelbetor-local';

CREATE DATABASE IF NOT EXISTS pelbetor CHARACTER SET utf8mb4 COLLATE utf8mb4_unicode_ci;
USE pelbetor;

CREATE TABLE df_organizacion (
    id_organizacion INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    id_cliente INT NOT NULL,
    tipo_organizacion VARCHAR(100) NOT NULL DEFAULT '',
    nombre VARCHAR(200) NOT NULL DEFAULT '',
    direccion VARCHAR(200) NOT NULL DEFAULT '',
    codigo_postal VARCHAR(20) NOT NULL DEFAULT '',
    localidad VARCHAR(100) NOT NULL DEFAULT '',
    provincia VARCHAR(100) NOT NULL DEFAULT '',
    comunidad_autonoma VARCHAR(100) NOT NULL DEFAULT '',
    CIFNIF VARCHAR(20) NOT NULL DEFAULT '',
    email VARCHAR(150) NOT NULL DEFAULT '',
    web VARCHAR(150) NOT NULL DEFAULT '',
    telefono VARCHAR(30) NOT NULL DEFAULT '',
    persona_contacto VARCHAR(150) NOT NULL DEFAULT '',
    logtipo LONGBLOB NULL,
    activado VARCHAR(5) NOT NULL DEFAULT 'Si'
) ENGINE=InnoDB;

CREATE TABLE df_usuarios (
    id_usuarios INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    id_organizacion INT NOT NULL,
    id_cliente INT NOT NULL,
    nombre_usuario VARCHAR(150) NOT NULL UNIQUE,
    `contraseña` VARCHAR(512) NOT NULL,
    nombre VARCHAR(100) NOT NULL DEFAULT '',
    apellidos VARCHAR(150) NOT NULL DEFAULT '',
    DNI VARCHAR(20) NOT NULL DEFAULT '',
    email VARCHAR(150) NOT NULL DEFAULT '',
    telefono VARCHAR(30) NOT NULL DEFAULT '',
    MAC VARCHAR(60) NOT NULL DEFAULT '',
    activado VARCHAR(5) NOT NULL DEFAULT 'Si',
    fechadeingreso DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP,
    FOREIGN KEY (id_organizacion) REFERENCES df_organizacion (id_organizacion)
) ENGINE=InnoDB;

CREATE TABLE df_pathtrabajo (
    id_pathtrabajo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
    id_usuario INT NOT NULL,
    camino VARCHAR(1024) NOT NULL,
    fecha DATETIME NOT NULL,
    FOREIGN KEY (id_usuario) REFERENCES df_usuarios (id_usuarios)
) ENGINE=InnoDB;

INSERT INTO df_organizacion (id_organizacion, id_cliente, tipo_organizacion, nombre, persona_contacto, activado)
VALUES (1, 1, 'Universidad', 'Laboratorio local de PelbeTor', 'Administración local', 'Si');

INSERT INTO df_usuarios (id_usuarios, id_organizacion, id_cliente, nombre_usuario, `contraseña`, nombre, apellidos, activado)
VALUES (1, 1, 1, @usuario, @contrasena, 'Usuario', 'Local', 'Si');

-- The service account of the imported connection string: TLS required, only the rights the
-- program uses.
CREATE USER 'pelbetor_servicio'@'127.0.0.1' IDENTIFIED BY 'pelbetor-servicio-local' REQUIRE SSL;
CREATE USER 'pelbetor_servicio'@'localhost' IDENTIFIED BY 'pelbetor-servicio-local' REQUIRE SSL;
GRANT SELECT ON pelbetor.df_usuarios TO 'pelbetor_servicio'@'127.0.0.1', 'pelbetor_servicio'@'localhost';
GRANT SELECT ON pelbetor.df_organizacion TO 'pelbetor_servicio'@'127.0.0.1', 'pelbetor_servicio'@'localhost';
GRANT SELECT, INSERT, UPDATE, DELETE ON pelbetor.df_pathtrabajo TO 'pelbetor_servicio'@'127.0.0.1', 'pelbetor_servicio'@'localhost';
