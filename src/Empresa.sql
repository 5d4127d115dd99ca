-- Tables that General.vb queries, with the columns it names. Predeterminado is a 0/1 flag.
CREATE TABLE IF NOT EXISTS Empresa (idEmpresa integer PRIMARY KEY);
CREATE TABLE IF NOT EXISTS TipBanco (idTipBanco integer PRIMARY KEY, Digitos integer);
CREATE TABLE IF NOT EXISTS EmpBanco (idEmpBanco integer PRIMARY KEY, idEmpresa integer, Predeterminado integer DEFAULT 0);
CREATE TABLE IF NOT EXISTS EmpDireccion (idEmpDireccion integer PRIMARY KEY, idEmpresa integer, idTipDomicilio integer, Predeterminado integer DEFAULT 0);
CREATE TABLE IF NOT EXISTS EmpContacto (idEmpContacto integer PRIMARY KEY, idEmpresa integer, idTipContacto integer, Predeterminado integer DEFAULT 0);
CREATE TABLE IF NOT EXISTS EmpLogo (idEmpLogo integer PRIMARY KEY, idEmpresa integer, Predeterminado integer DEFAULT 0);
CREATE TABLE IF NOT EXISTS EmpContabilidad (idEmpresa integer);
