CREATE TABLE [dbo].[Alumnos] (
    [Matricula] NVARCHAR(20) NOT NULL PRIMARY KEY,
    [Nombre] NVARCHAR(50), [APaterno] NVARCHAR(50), [AMaterno] NVARCHAR(50),
    [RFC] NVARCHAR(13), [CURP] NVARCHAR(18), [Sexo] NVARCHAR(10),
    [clv_estado] INT, [clv_municipio] INT, [clv_localidad] INT
);
CREATE TABLE [dbo].[Maestros] (
    [Nomina] NVARCHAR(20) NOT NULL PRIMARY KEY,
    [Nombre] NVARCHAR(50), [APaterno] NVARCHAR(50), [AMaterno] NVARCHAR(50),
    [RFC] NVARCHAR(13), [CURP] NVARCHAR(18), [Sexo] NVARCHAR(10),
    [clv_estado] INT, [clv_municipio] INT, [clv_localidad] INT
);
CREATE TABLE [dbo].[Directivos] (
    [Nomina] NVARCHAR(20) NOT NULL PRIMARY KEY,
    [Nombre] NVARCHAR(50), [APaterno] NVARCHAR(50), [AMaterno] NVARCHAR(50),
    [RFC] NVARCHAR(13), [CURP] NVARCHAR(18), [Sexo] NVARCHAR(10),
    [clv_estado] INT, [clv_municipio] INT, [clv_localidad] INT
);
