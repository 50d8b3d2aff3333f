-- The tables and columns of the suite's databases that the program and its stand-ins read and
-- write, in MariaDB. Every database of the suite (identification, basic and secondary education,
-- vocational education, the ministry's reference data, ...) is this one database: the program
-- qualifies names with a database name that the stand-in's SQL rewrites away. Table names are
-- case-insensitive (the server runs with lower_case_table_names=1). A column that a query names
-- without its table exists in only one of the tables that query joins.

-- Identification ---------------------------------------------------------------------------

-- The pupils.
CREATE TABLE I_IdentAluno (
    PK_IdentAluno INT AUTO_INCREMENT PRIMARY KEY,
    NumeroProcesso INT,
    Nome VARCHAR(255),
    Nascimento DATETIME,
    NFiscal INT,
    Id_TipoDocIdent INT,
    OutroDocIdent VARCHAR(30),
    Residencia VARCHAR(255),
    Id_Codigo_Postal INT,
    Pai VARCHAR(255),
    Mae VARCHAR(255)
);

-- The types of identity document (code and name).
CREATE TABLE D_TipoDocIdent (
    PK_TipoDocIdent INT AUTO_INCREMENT PRIMARY KEY,
    TipoDocIdent VARCHAR(100)
);

-- The group's schools, with their ministry (MISI) code.
CREATE TABLE D_EscolasAgrupamento (
    PK_EscolaAgrupamento INT AUTO_INCREMENT PRIMARY KEY,
    CodigoEscolaMISI INT,
    NomeEscola VARCHAR(255),
    Activa TINYINT(1)
);

-- The school years ("7.º Ano") and the short name their classes carry ("7").
CREATE TABLE D_NomeAnoEscolar (
    PK_NomeAnoEscolar INT AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(100),
    NomeAbreviadoParaTurma VARCHAR(20)
);

-- The guardians; the postal code in two parts (CP4-CP3).
CREATE TABLE D_EncarregadoEducacao (
    PK_EncarregadoEducacao INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(255),
    Nif VARCHAR(20),
    CP4 VARCHAR(4),
    CP3 VARCHAR(3),
    Residencia VARCHAR(255),
    Localidade VARCHAR(100)
);

-- Basic and secondary education ------------------------------------------------------------

-- The classes of a school year. FK_Escola is the school (D_EscolasAgrupamento) in basic
-- education; vocational education names it FK_EscolaAgrupamento.
CREATE TABLE M_Turma (
    PK_Turma INT AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT,
    FK_EscolaAgrupamento INT,
    FK_Ano INT,
    FK_Curso INT,
    AnoLectivo INT,
    Designacao VARCHAR(50)
);

-- The enrolments of the pupils in classes. FK_SituacaoDaMatricula is the situation in basic
-- education, FK_SituacaoMatricula in vocational education (1, 6 and 8: valid; 2 and 3: void);
-- likewise FK_EncarregadoEducacao and EncarregadoEducacao (the guardian). ReduzTurma is 1 when
-- the pupil reduces the size of the class (read as a number).
CREATE TABLE M_Matricula (
    PK_Matricula INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT,
    FK_Turma INT,
    FK_Nivel INT,
    FK_SituacaoDaMatricula INT,
    FK_SituacaoMatricula INT,
    FK_EncarregadoEducacao INT,
    EncarregadoEducacao INT,
    EscalaoAbonoFamilia INT,
    EscalaoAse VARCHAR(10),
    TransitaExtenso VARCHAR(50),
    ReduzTurma INT,
    Cei TINYINT(1),
    DataMatricula DATETIME
);

-- The final evaluation of an enrolment in a class.
CREATE TABLE M_AvaliacaoMatriculaTurma (
    PK_AvaliacaoMatriculaTurma INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT,
    FK_Matricula INT,
    FK_AvaliacaoMatricula INT
);

-- The courses of the group's classes; Codigo_Interno is the course's code at the central.
CREATE TABLE M_Curso (
    PK_Curso INT AUTO_INCREMENT PRIMARY KEY,
    Codigo_Interno INT
);

-- The answers of the guardian to the enrolment questionnaire of a pupil in a school year: home
-- and work address, each postal code as written ("1000-001 Lisboa").
CREATE TABLE Q_MatriculaDadosExtraEE (
    PK_MatriculaDadosExtraEE INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT,
    AnoLetivo INT,
    Morada VARCHAR(255),
    CodPostal VARCHAR(100),
    MoradaTrabalho VARCHAR(255),
    CodPostalTrabalho VARCHAR(100)
);

-- The enrolment central's course catalogue: each course with the curricular years (the central's
-- codes, 1 to 16) it is offered for.
CREATE TABLE CentralCursos (
    Codigo INT PRIMARY KEY,
    Nome VARCHAR(255),
    AnoCurricularInicial INT,
    AnoCurricularFinal INT
);

-- Vocational education: a class's curricular offer, its shifts, and the enrolments in a shift.

CREATE TABLE M_OfertaCurricular (
    PK_OfertaCurricular INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT
);

CREATE TABLE M_OfertaTurno (
    PK_OfertaTurno INT AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaCurricular INT
);

CREATE TABLE M_LinhaMatricula (
    PK_LinhaMatricula INT AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaTurno INT,
    FK_Matricula INT
);

-- The ministry's reference data (MISI) ---------------------------------------------------------

-- The public schools; Agrup_Id is the school's group (NULL for a school outside any group);
-- Freguesia the parish code, whose first four digits are the municipality's.
CREATE TABLE Escolas_MISI (
    Cod_Escola INT PRIMARY KEY,
    Nome VARCHAR(255),
    Agrup_Id INT,
    Freguesia VARCHAR(6)
);

-- The private schools; their codes are text, not always numbers.
CREATE TABLE EscolasPrivado_MISI (
    Codigo VARCHAR(20) PRIMARY KEY,
    Designacao VARCHAR(255)
);

-- The school groups, with the code of their municipality (four digits, as in Concelhos_MISI).
CREATE TABLE Agrupamentos_MISI (
    Pk_AgrupamentoMISI INT AUTO_INCREMENT PRIMARY KEY,
    Cod_Agrupamento INT UNIQUE,
    Nome_Agrupamento VARCHAR(255),
    Concelho VARCHAR(4)
);

-- The municipalities, keyed by their four-digit code ("0106").
CREATE TABLE Concelhos_MISI (
    CodConc VARCHAR(4) PRIMARY KEY,
    Concelho VARCHAR(100)
);

-- The postal codes: Codigo the first four digits, CP3 the last three.
CREATE TABLE T_Codigos_Postais (
    Id INT AUTO_INCREMENT PRIMARY KEY,
    Codigo VARCHAR(4),
    CP3 VARCHAR(3),
    Localidade VARCHAR(100)
);
