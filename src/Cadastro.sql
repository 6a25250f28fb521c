-- Creates the database and table that SalvarImagem and RecuperarImagem use.
-- Run once before the first start: sqlcmd -S .\SQLEXPRESS -E -i src\Cadastro.sql
CREATE DATABASE Cadastro;
GO
USE Cadastro;
GO
CREATE TABLE Imagens (
    imagemId INT IDENTITY(1,1) PRIMARY KEY,
    imagemNome VARCHAR(255),
    Imagem VARBINARY(MAX)
);
GO
