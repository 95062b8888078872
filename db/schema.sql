-- PostgreSQL schema read and written by the eSocial module's SQL (src/).
-- Loads into a new, empty database, either with psql or as one command text.
-- Tables the code names without a schema (firmas, tpexame, corpoasos, parametros, empresa,
-- esoc_s1020, tpaso) live in public.

CREATE SCHEMA IF NOT EXISTS public;
CREATE SCHEMA IF NOT EXISTS esocial;
CREATE SCHEMA IF NOT EXISTS eventos_avulsos;

-- Models.Esocial_s2210.GetItemAsync calls unaccent(...).
CREATE EXTENSION IF NOT EXISTS unaccent;

-- ===========================================================================================
-- Counters
-- ===========================================================================================

-- fazseq(nome): the next number of a named counter (EnviaEmail 'envioemail',
-- ClassS2240.AgNoc/Epi/RespReg 's2240_agnoc', 's2240_epi', 's2240_respreg'). A counter is
-- created at 1 on its first use.
CREATE TABLE public.fazseq_contador (
    nome  text PRIMARY KEY,
    valor integer NOT NULL
);

CREATE FUNCTION public.fazseq(nome text) RETURNS integer
LANGUAGE sql
AS $$
    INSERT INTO public.fazseq_contador AS c (nome, valor)
    VALUES ($1, 1)
    ON CONFLICT (nome) DO UPDATE SET valor = c.valor + 1
    RETURNING c.valor;
$$;

-- Database.FazSeqESocial(tabela): UPDATE ... SET valor = valor + 1 WHERE tabela = ... RETURNING valor.
CREATE TABLE esocial.esocial_sequencia (
    tabela text PRIMARY KEY,
    valor  integer NOT NULL DEFAULT 0
);

-- ===========================================================================================
-- public: settings
-- ===========================================================================================

-- Database.Parametro / Biblioteca.IDeSocial (eSocialS, eSocialH). Text: the code also assigns
-- unquoted numbers (valor=2024010112), which PostgreSQL casts to text on assignment.
CREATE TABLE public.parametros (
    parametro text PRIMARY KEY,
    valor     text
);

-- eSocial_Form.MontaComboFirmas: folder where the XML files go ('' = desktop).
CREATE TABLE public.empresa (
    local_esocial text
);

-- Operators. empresa is a comma-separated list of codfirma spliced into IN (...), or NULL/''.
CREATE TABLE public.senha (
    codoperador integer PRIMARY KEY,
    nome        text,
    empresa     text,
    ativo       boolean
);

CREATE TABLE public.documentos_sistema (
    documento     text PRIMARY KEY,
    nome          text,
    arquivo       bytea,
    data_inclusao timestamp
);

-- ===========================================================================================
-- public: companies, people, doctors, exams
-- ===========================================================================================

CREATE TABLE public.firmas (
    codfirma                integer PRIMARY KEY,
    nome                    text,
    fantasia                text,
    cgc                     text,
    -- inscription type as text, '1' CNPJ / '2' CPF (CASE with par.tpinsc::VARCHAR in My_eSocial2220)
    cgccpfcnpj              varchar,
    ativo                   boolean,
    situacao                smallint,
    tipoxml                 char(1),
    envioxml                char(1),
    emailesocial            text,
    enviareventoempresa     boolean DEFAULT FALSE,
    enviareventofuncionario boolean DEFAULT FALSE,
    enviarreciboempresa     boolean DEFAULT FALSE,
    enviarrecibofuncionario boolean DEFAULT FALSE,
    codarquivo              integer
);

CREATE TABLE public.pacientes (
    codpaci integer PRIMARY KEY,
    nome    text,
    cic     text,
    email   text DEFAULT ''
);

CREATE TABLE public.firmas_setor_funcao (
    codfsf     integer PRIMARY KEY,
    codfirma   integer,
    codlotacao integer
);

CREATE TABLE public.funcionarios (
    codfuncionario               integer PRIMARY KEY,
    codpaci                      integer,
    codfirma                     integer,
    codfsf                       integer,
    matricula                    text,
    codigo_categoria_trabalhador integer,
    resultado_aso_esocial        boolean,
    resultado_exame_esocial      boolean
);

CREATE TABLE public.medicos (
    codmedico integer PRIMARY KEY,
    nome      text,
    cpf       text,
    crm       text,
    ufcrm     text,
    tipo      smallint,
    sigla     text
);

-- eSocial S-1020 (lotação) data per company.
CREATE TABLE public.esoc_s1020 (
    codfirma   integer,
    codlotacao integer,
    codmedico  integer,
    codrespamb integer,
    ativo      boolean,
    vencpcmso  date
);

CREATE TABLE public.tpaso (
    codtpaso integer PRIMARY KEY,
    nome     text,
    esocial  integer
);

CREATE TABLE public.tpexame (
    codtpexame      integer PRIMARY KEY,
    nome            text,
    esocial         integer,
    esocial_obsproc text
);

CREATE TABLE public.asos (
    codaso         integer PRIMARY KEY,
    codpaciente    integer,
    codfirma       integer,
    codfuncionario integer,
    codlotacao     integer,
    codtpaso       integer,
    codmedex       integer,
    data           date,
    finalizado     date,
    apto           boolean,
    esocial        text,
    alterado       boolean
);

-- ASO of a private patient (asos.codfirma NULL): employer and worker data.
CREATE TABLE public.asos_particular_firma_funcionario (
    codaso                       integer PRIMARY KEY,
    tpinsc                       smallint,
    nrinsc                       text,
    matricula                    text,
    codigo_categoria_trabalhador integer,
    resultado_aso_esocial        boolean,
    resultado_exame_esocial      boolean
);

-- Exam lines of an ASO (read with SELECT c.*: realizado, data, resultado).
CREATE TABLE public.corpoasos (
    codaso     integer,
    codtpexame integer,
    data       date,
    realizado  boolean,
    resultado  smallint
);

-- Mail queue (EnviaEmail); codigo from fazseq('envioemail').
CREATE TABLE public.envioemail (
    codigo            integer PRIMARY KEY,
    nome              text,
    email             text,
    assunto           text,
    mensagem          text,
    anexos            text,
    nrevento          smallint,
    evento_xml        text,
    retornoevento_xml text
);

-- ===========================================================================================
-- esocial: settings
-- ===========================================================================================

CREATE TABLE esocial.esocial_parametros (
    parametro text PRIMARY KEY,
    valor     text
);

-- ===========================================================================================
-- esocial: events
-- ===========================================================================================

-- S-2210 (accident report).
CREATE TABLE esocial.esocial_s2210 (
    id                 serial PRIMARY KEY,
    funcionario_id     integer,
    nrrecibo           varchar(23),
    dtacid             date,
    tpacid             smallint,
    hracid             time,
    hrstrabantesacid   interval,
    tpcat              smallint,
    indcatobito        boolean,
    dtobito            date,
    indcomunpolicia    boolean,
    codsitgeradora     integer,
    iniciatcat         smallint,
    obscat             varchar(999),
    ultdiatrab         date,
    houveafast         boolean,
    tplocal            smallint,
    dsclocal           varchar(255),
    tplograd           varchar(4),
    dsclograd          varchar(100),
    nrlograd           varchar(10),
    complemento        varchar(30),
    bairro             varchar(90),
    cep                varchar(8),
    codmunic           integer,
    uf                 varchar(2),
    pais               char(3),
    codpostal          varchar(12),
    idelocalacid       boolean,
    tpinsc             smallint,
    nrinsc             varchar(14),
    codparteating      integer,
    lateralidade       smallint,
    codagntcausador    integer,
    dtatendimento      date,
    hratendimento      time,
    indinternacao      boolean,
    durtrat            smallint,
    indafast           boolean,
    dsclesao           integer,
    dsccomplesao       varchar(200),
    diagprovavel       varchar(100),
    codcid             varchar(4),
    observacao         varchar(255),
    nmemit             varchar(70),
    ideoc              smallint,
    nroc               varchar(14),
    ufoc               char(2),
    nrreccatorig       char(23),
    unidadeatendimento varchar(100)
);

-- S-2221 (toxicological exam).
CREATE TABLE esocial.esocial_s2221 (
    id             serial PRIMARY KEY,
    funcionario_id integer,
    nrrecibo       varchar(23),
    dtexame        date,
    cnpjlab        varchar(14),
    codseqexame    varchar(11),
    nmmed          varchar(70),
    nrcrm          varchar(10),
    ufcrm          varchar(2)
);

-- S-2240 (exposure to risk agents).
CREATE TABLE esocial.esocial_s2240 (
    codigo                     integer PRIMARY KEY,
    codfuncionario             integer,
    ideevento_indretif         smallint,
    ideevento_nrrecibo         text,
    ideevento_tpamb            smallint,
    ideevento_procemi          smallint,
    ideevento_verproc          text,
    ideempregador_tpinsc       smallint,
    ideempregador_nrinsc       text,
    idevinculo_cpftrab         text,
    idevinculo_matricula       text,
    idevinculo_codcateg        integer,
    infoexprisco_dtinicondicao date,
    infoexprisco_dtfimcondicao date,
    infoamb_localamb           smallint,
    infoamb_dscsetor           text,
    infoamb_tpinsc             smallint,
    infoamb_nrinsc             text,
    infoativ_dscativdes        text,
    obs_obscompl               text,
    alterado                   boolean
);

CREATE TABLE esocial.esocial_s2240_agnoc (
    codigo                 integer PRIMARY KEY,
    codigo_esocial_s2240   integer,
    agnoc_codagnoc         text,
    agnoc_dscagnoc         text,
    agnoc_tpaval           smallint,
    agnoc_intconc          numeric,
    agnoc_limtol           numeric,
    agnoc_unmed            smallint,
    agnoc_tecmedicao       text,
    agnoc_nrprocjud        text,
    epcepi_utilizepc       smallint,
    epcepi_eficepc         char(1),
    epcepi_utilizepi       smallint,
    epcepi_eficepi         char(1),
    epicompl_preenche      boolean,
    epicompl_medprotecao   char(1),
    epicompl_condfuncto    char(1),
    epicompl_usoinint      char(1),
    epicompl_przvalid      char(1),
    epicompl_periodictroca char(1),
    epicompl_higienizacao  char(1)
);

CREATE TABLE esocial.esocial_s2240_epi (
    codigo                     integer PRIMARY KEY,
    codigo_esocial_s2240_agnoc integer,
    epi_docaval                text,
    epi_dscepi                 text,
    epi_eficepi                char(1)
);

-- codigo from FazSeqESocial('esocial_s2240_respreg').
CREATE TABLE esocial.esocial_s2240_respreg (
    codigo               integer PRIMARY KEY,
    codigo_esocial_s2240 integer,
    respreg_cpfresp      text,
    respreg_ideoc        smallint,
    respreg_dscoc        text,
    respreg_nroc         text,
    respreg_ufoc         text
);

-- S-3000 (exclusion) and the events it excludes.
CREATE TABLE esocial.s3000 (
    codigo            integer PRIMARY KEY,
    tpevento          smallint,
    nrrecibo          text,
    nrrecibo_exclusao text
);

CREATE TABLE esocial.s3000_s2220 (
    codigo_s3000 integer,
    codaso       integer,
    PRIMARY KEY (codigo_s3000, codaso)
);

CREATE TABLE esocial.s3000_s2240 (
    codigo_s3000         integer,
    codigo_esocial_s2240 integer,
    PRIMARY KEY (codigo_s3000, codigo_esocial_s2240)
);

-- "Ready to send" flags (upserted by eSocial_Form.AtualizaProntoParaEnvio).
CREATE TABLE esocial.esocial_s2210_pronto_envio (
    s2210_id integer PRIMARY KEY,
    pronto   boolean
);

CREATE TABLE esocial.esocial_s2220_pronto_envio (
    codaso integer PRIMARY KEY,
    pronto boolean
);

CREATE TABLE esocial.esocial_s2221_pronto_envio (
    s2221_id integer PRIMARY KEY,
    pronto   boolean
);

CREATE TABLE esocial.esocial_s2240_pronto_envio (
    codigo_esocial_s2240 integer PRIMARY KEY,
    pronto               boolean
);

-- Links between queued mails and their events.
CREATE TABLE esocial.email_s2220 (
    codigo_email integer,
    codigo_aso   integer,
    PRIMARY KEY (codigo_email, codigo_aso)
);

CREATE TABLE esocial.email_s2240 (
    codigo_email         integer,
    codigo_esocial_s2240 integer,
    PRIMARY KEY (codigo_email, codigo_esocial_s2240)
);

-- ===========================================================================================
-- esocial: lots sent and their events
-- ===========================================================================================

-- One lot. codigo from FazSeqESocial('esocial_envelope'). insertEnvio writes only the envio_*
-- columns; until the lot is queried it stays "in processing" (101), which the lot query
-- (processamento_codstatus < 200 OR > 301) picks up and the grid reads (the date straight into
-- a Date, so it is never NULL; 0001-01-01 is the code's own "no date").
CREATE TABLE esocial.esocial_envelope (
    codigo                                 integer PRIMARY KEY,
    protocolo                              text,
    envio_datahora                         timestamp,
    envio_codstatus                        smallint,
    envio_dscstatus                        text,
    envio_ocorrencias                      text,
    envio_xml                              text,
    processamento_datahora                 timestamp DEFAULT '0001-01-01 00:00:00',
    processamento_codstatus                smallint DEFAULT 101,
    processamento_dscstatus                text DEFAULT 'Em processamento.',
    processamento_tempo_estimado_conclusao integer DEFAULT 0,
    processamento_ocorrencias              text DEFAULT '',
    processamento_xml                      text
);

-- Event rows of a lot. The insert writes codigo (or lets it default), codigo_envelope, the link
-- to the source record, id and evento_xml; the status columns start as "in processing" until
-- the lot is queried.
CREATE TABLE esocial.esocial_envelope_s2210 (
    codigo            serial PRIMARY KEY,
    codigo_envelope   integer,
    s2210_id          integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

-- codigo from FazSeqESocial('esocial_envelope_s2220').
CREATE TABLE esocial.esocial_envelope_s2220 (
    codigo            integer PRIMARY KEY,
    codigo_envelope   integer,
    codaso            integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

CREATE TABLE esocial.esocial_envelope_s2221 (
    codigo            serial PRIMARY KEY,
    codigo_envelope   integer,
    s2221_id          integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

-- codigo from FazSeqESocial('esocial_envelope_s2240').
CREATE TABLE esocial.esocial_envelope_s2240 (
    codigo               integer PRIMARY KEY,
    codigo_envelope      integer,
    codigo_esocial_s2240 integer,
    id                   text,
    evento_xml           text,
    codstatus            smallint DEFAULT 101,
    dscstatus            text DEFAULT 'Em processamento.',
    ocorrencias          text DEFAULT '',
    nrrecibo             text DEFAULT '',
    retornoevento_xml    text
);

-- S-3000 event rows; the link to esocial.s3000 is esocial_envelope_eventos_s3000.
CREATE TABLE esocial.esocial_envelope_eventos (
    codigo            serial PRIMARY KEY,
    codigo_envelope   integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

CREATE TABLE esocial.esocial_envelope_eventos_s3000 (
    codigo_envelope_eventos integer,
    codigo_s3000            integer,
    PRIMARY KEY (codigo_envelope_eventos, codigo_s3000)
);

-- Standalone (eventos_avulsos) event rows.
CREATE TABLE esocial.esocial_envelope_s2210_avulso (
    codigo            serial PRIMARY KEY,
    codigo_envelope   integer,
    cods2210          integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

-- codigo from FazSeqESocial('esocial_envelope_s2220_avulso').
CREATE TABLE esocial.esocial_envelope_s2220_avulso (
    codigo            integer PRIMARY KEY,
    codigo_envelope   integer,
    cods2220          integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

-- codigo from FazSeqESocial('esocial_envelope_s2240_avulso').
CREATE TABLE esocial.esocial_envelope_s2240_avulso (
    codigo            integer PRIMARY KEY,
    codigo_envelope   integer,
    cods2240          integer,
    id                text,
    evento_xml        text,
    codstatus         smallint DEFAULT 101,
    dscstatus         text DEFAULT 'Em processamento.',
    ocorrencias       text DEFAULT '',
    nrrecibo          text DEFAULT '',
    retornoevento_xml text
);

-- ===========================================================================================
-- eventos_avulsos: standalone events of people outside any company
-- ===========================================================================================

CREATE TABLE eventos_avulsos.pessoas (
    codigo      integer PRIMARY KEY,
    nome        text,
    cpf         varchar(11),
    codoperador integer
);

CREATE TABLE eventos_avulsos.s2210 (
    id                 serial PRIMARY KEY,
    funcionario_id     integer,
    codigo_pessoa      integer,
    nrrecibo           varchar(23),
    tpinsc_emp         integer,
    nrinsc_emp         varchar(14),
    matricula          varchar(30),
    codcateg           integer,
    dtacid             date,
    tpacid             smallint,
    hracid             time,
    hrstrabantesacid   time,
    tpcat              smallint,
    indcatobito        boolean,
    dtobito            date,
    indcomunpolicia    boolean,
    codsitgeradora     integer,
    iniciatcat         smallint,
    obscat             varchar(999),
    ultdiatrab         date,
    houveafast         boolean,
    tplocal            smallint,
    dsclocal           varchar(255),
    tplograd           varchar(4),
    dsclograd          varchar(100),
    nrlograd           varchar(10),
    complemento        varchar(30),
    bairro             varchar(90),
    cep                varchar(8),
    codmunic           integer,
    uf                 varchar(2),
    pais               char(3),
    codpostal          varchar(12),
    idelocalacid       boolean,
    tpinsc             smallint,
    nrinsc             varchar(14),
    codparteating      integer,
    lateralidade       smallint,
    codagntcausador    integer,
    dtatendimento      date,
    hratendimento      time,
    indinternacao      boolean,
    durtrat            smallint,
    indafast           boolean,
    dsclesao           integer,
    dsccomplesao       varchar(200),
    diagprovavel       varchar(100),
    codcid             varchar(4),
    observacao         varchar(255),
    nmemit             varchar(70),
    ideoc              smallint,
    nroc               varchar(14),
    ufoc               char(2),
    nrreccatorig       char(23),
    unidadeatendimento varchar(100)
);

CREATE TABLE eventos_avulsos.s2220 (
    codigo                integer PRIMARY KEY,
    codigo_pessoa         integer,
    nrrecibo              text,
    tpinsc                smallint,
    nrinsc                text,
    matricula             text,
    codcateg              integer,
    tipoaso               integer,
    dtaso                 date,
    resaso                boolean,
    codigo_medico         integer,
    codigo_respmonit      integer,
    resultado_aso         boolean,
    resultado_exame       boolean,
    codoperador           integer,
    data_ultima_alteracao timestamp,
    modulo                text
);

CREATE TABLE eventos_avulsos.s2220_exames (
    codigo        integer PRIMARY KEY,
    codigo_s2220  integer,
    dtexm         date,
    procrealizado integer,
    obsproc       text,
    ordexame      smallint,
    indresult     smallint
);

CREATE TABLE eventos_avulsos.s2240 (
    codigo           integer PRIMARY KEY,
    codigo_pessoa    integer,
    codoperador      integer,
    nrrecibo         text,
    tpinsc           integer,
    nrinsc           text,
    matricula        text,
    codcateg         integer,
    dtinicondicao    date,
    dtfimcondicao    date,
    infoamb_localamb integer,
    infoamb_dscsetor text,
    infoamb_tpinsc   integer,
    infoamb_nrinsc   text,
    dscativdes       text,
    obscompl         text
);

-- codigo from fazseq('s2240_agnoc').
CREATE TABLE eventos_avulsos.s2240_agnoc (
    codigo            integer PRIMARY KEY,
    codigo_s2240      integer,
    codagnoc          text,
    dscagnoc          text,
    tpaval            integer,
    intconc           text,
    limtol            text,
    unmed             integer,
    tecmedicao        text,
    utilizepc         integer,
    eficepc           char(1),
    utilizepi         integer,
    eficepi           char(1),
    epicompl_preenche boolean,
    medprotecao       char(1),
    condfuncto        char(1),
    usoinint          char(1),
    przvalid          char(1),
    periodictroca     char(1),
    higienizacao      char(1),
    nrprocjud         text
);

-- codigo from fazseq('s2240_epi').
CREATE TABLE eventos_avulsos.s2240_epi (
    codigo             integer PRIMARY KEY,
    codigo_s2240_agnoc integer,
    docaval            text,
    dscepi             text
);

-- codigo from fazseq('s2240_respreg').
CREATE TABLE eventos_avulsos.s2240_respreg (
    codigo         integer PRIMARY KEY,
    codigo_s2240   integer,
    medico_respreg integer
);

-- ===========================================================================================
-- Seed rows the code needs to run
-- ===========================================================================================

INSERT INTO public.parametros (parametro, valor) VALUES
    ('eSocialS', '0'),
    ('eSocialH', '');

-- One counter for each name passed to Database.FazSeqESocial.
INSERT INTO esocial.esocial_sequencia (tabela, valor) VALUES
    ('esocial_envelope', 0),
    ('esocial_envelope_s2220', 0),
    ('esocial_envelope_s2240', 0),
    ('esocial_envelope_s2220_avulso', 0),
    ('esocial_envelope_s2240_avulso', 0),
    ('esocial_s2240_respreg', 0);

-- Keys read by Certificado and EnviaEmail.
INSERT INTO esocial.esocial_parametros (parametro, valor) VALUES
    ('Certificado', ''),
    ('CertificadoSenha', ''),
    ('tpAmb', '2'),
    ('ideTransmissor_tpInsc', '1'),
    ('ideTransmissor_nrInsc', ''),
    ('EnviaEMailParticular', 'false');

INSERT INTO public.empresa (local_esocial) VALUES ('');
