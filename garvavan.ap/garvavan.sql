-- std10: users (common.gd10); login, password reset, rights memo, mail settings rows sys0..sys3
CREATE TABLE std10 (
    userid nvarchar(60) NOT NULL,
    username nvarchar(100),
    pwd nvarchar(200),
    lastpwd nvarchar(max),
    pwdtip nvarchar(200),
    adnm nvarchar(100),
    orgid nvarchar(20),
    email nvarchar(500),
    tel nvarchar(50),
    allowip nvarchar(500),
    status int,
    updmk int,
    grpid int,
    startfunid nvarchar(50),
    lmtdate int,
    errcnt int,
    lastlogindt int,
    lastlogintime int,
    lastip nvarchar(200),
    cerkey nvarchar(200),
    trsdate int,
    trstime int,
    wrktext nvarchar(max),
    clstext nvarchar(max),
    content1 nvarchar(max),
    PRIMARY KEY (userid)
);

-- stl06: login log (common.sLogFile, columns as insertLog writes them); also lock rows lockclear/lockip
CREATE TABLE stl06 (
    userid nvarchar(60) NOT NULL,
    pgmid nvarchar(100) NOT NULL,
    indates int NOT NULL,
    intimes int NOT NULL,
    outtimes int,
    pgmver nvarchar(250),
    locip nvarchar(250),
    locname nvarchar(200),
    user_agent nvarchar(60),
    PRIMARY KEY (userid, pgmid, indates, intimes)
);

-- stl12: system notices shown at login (msgkind 1, valid from msgdt/msgtime to vlddt/vldtime)
CREATE TABLE stl12 (
    msgkind int NOT NULL,
    msgdt int NOT NULL,
    msgtime int NOT NULL,
    vlddt int,
    vldtime int,
    rmk1 nvarchar(2000),
    PRIMARY KEY (msgkind, msgdt, msgtime)
);

-- std15: calendars and templates by kinds/funid (kinds 9 = holiday marks of ROC year funid, 13x31 digits in content1)
CREATE TABLE std15 (
    kinds int NOT NULL,
    funid nvarchar(50) NOT NULL,
    content1 nvarchar(max),
    PRIMARY KEY (kinds, funid)
);

-- stc01: units/agencies (name and mail addresses)
CREATE TABLE stc01 (
    orgid nvarchar(20) NOT NULL,
    chiname nvarchar(200),
    ipmail nvarchar(1000),
    blgorg int,
    PRIMARY KEY (orgid)
);

-- std01: start functions/menus (memo content with program rules, keyed by std10.startfunid)
CREATE TABLE std01 (
    funid nvarchar(50) NOT NULL,
    content nvarchar(max),
    PRIMARY KEY (funid)
);

-- stv01: program store (common.gV01File; table name inferred, see report): program files by version
CREATE TABLE stv01 (
    pgmid nvarchar(100) NOT NULL,
    ver nvarchar(20) NOT NULL,
    content1 image,
    PRIMARY KEY (pgmid, ver)
);

-- stl25: per-user settings memo (menu favourites funid 'menu', program values by funid)
CREATE TABLE stl25 (
    userid nvarchar(60) NOT NULL,
    funid nvarchar(200) NOT NULL,
    trsdate int,
    trstime int,
    content1 nvarchar(max),
    PRIMARY KEY (userid, funid)
);

-- stl09: per-user program parameters (setUserParm/getUserParm)
CREATE TABLE stl09 (
    userid nvarchar(60) NOT NULL,
    pgmid nvarchar(100) NOT NULL,
    parmid nvarchar(100) NOT NULL,
    parmval nvarchar(max),
    transdate int,
    transtime int,
    PRIMARY KEY (userid, pgmid, parmid)
);

-- stl07: program log text (writeLogItem), long text split into 4000-character pieces
CREATE TABLE stl07 (
    userid nvarchar(60) NOT NULL,
    pgmid nvarchar(100) NOT NULL,
    transdate int NOT NULL,
    transtime int NOT NULL,
    seq1 int NOT NULL,
    content1 nvarchar(4000),
    PRIMARY KEY (userid, pgmid, transdate, transtime, seq1)
);

-- stl26: batch process log (insertProclog/updateProclog, logseq=)
CREATE TABLE stl26 (
    seq1 bigint NOT NULL,
    procmk int,
    sendmk int,
    userid nvarchar(60),
    pgmid nvarchar(100),
    procmsg nvarchar(max),
    trsdt int,
    trstime int,
    funid nvarchar(50),
    ym int,
    kinds int,
    begindt int,
    begintime int,
    enddt int,
    endtime int,
    procparm nvarchar(2000),
    transdate int,
    transtime int,
    PRIMARY KEY (seq1)
);

-- stl05: data access log (writeDBLog), one row per distinct query/update call
CREATE TABLE stl05 (
    trsdt int NOT NULL,
    trstime int NOT NULL,
    userid nvarchar(60) NOT NULL,
    opermode int NOT NULL,
    types int NOT NULL,
    funid bigint NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    code1 int NOT NULL,
    code2 int NOT NULL,
    code3 int NOT NULL,
    code4 int NOT NULL,
    code5 int NOT NULL,
    reccnt int,
    PRIMARY KEY (trsdt, trstime, userid, opermode, types, funid, yy, mm, dd, code1, code2, code3, code4, code5)
);

-- stl29: search word statistics (AI word suggestions, hit counts)
CREATE TABLE stl29 (
    kinds int NOT NULL,
    word1 nvarchar(200) NOT NULL,
    word2 nvarchar(200) NOT NULL,
    cnt int,
    PRIMARY KEY (kinds, word1, word2)
);

-- stl13: file conversion requests/results (ODS conversion centre, outcontent holds the file)
CREATE TABLE stl13 (
    kinds int NOT NULL,
    types int NOT NULL,
    rptid bigint NOT NULL,
    cycle int NOT NULL,
    ymf int NOT NULL,
    ymt int NOT NULL,
    outmode int NOT NULL,
    trsdate int NOT NULL,
    trstime int NOT NULL,
    procmk int,
    fshtime int,
    pages int,
    parm1 nvarchar(200),
    outfile nvarchar(500),
    outcontent image,
    locname nvarchar(100),
    sip nvarchar(100),
    PRIMARY KEY (kinds, types, rptid, cycle, ymf, ymt, outmode, trsdate, trstime)
);

-- stn11: mail and messages (sendkind 1 mail, 8 notice, 9 draft), linked to stn12 by senddt/sendtime/sendseq
CREATE TABLE stn11 (
    senddt int NOT NULL,
    sendtime int NOT NULL,
    sendseq int NOT NULL,
    sendkind int,
    sendmark int,
    impmark int,
    sendid nvarchar(60),
    sendmail nvarchar(250),
    sendnm nvarchar(250),
    recmail nvarchar(250),
    recnm nvarchar(250),
    subject nvarchar(2000),
    msgtext nvarchar(max),
    attachcnt int,
    rettext nvarchar(max),
    retid nvarchar(60),
    retdt int,
    rettime int,
    PRIMARY KEY (senddt, sendtime, sendseq)
);

-- stn12: mail attachments (file content as base64 text)
CREATE TABLE stn12 (
    senddt int NOT NULL,
    sendtime int NOT NULL,
    sendseq int NOT NULL,
    attachseq int NOT NULL,
    sendkind int,
    filname nvarchar(260),
    content nvarchar(max),
    PRIMARY KEY (senddt, sendtime, sendseq, attachseq)
);

-- std17: Excel templates (file in content1; fileid 'defxls' is the default workbook)
CREATE TABLE std17 (
    types int NOT NULL,
    funid nvarchar(50) NOT NULL,
    fileid nvarchar(50) NOT NULL,
    cname nvarchar(200),
    descs nvarchar(1000),
    clsid int,
    wrkid int,
    trsdt int,
    trstime int,
    trsuserid nvarchar(60),
    filetype int,
    content1 image,
    PRIMARY KEY (types, funid, fileid)
);

-- stl03: chart header sets (type 90, fileid 'chart'+set number, memo content)
CREATE TABLE stl03 (
    type int NOT NULL,
    fileid nvarchar(50) NOT NULL,
    descs nvarchar(200),
    tdate int,
    ftime int,
    userid nvarchar(60),
    content nvarchar(max),
    PRIMARY KEY (type, fileid)
);

-- std03: report format definitions by type/funid (memo content, sdsearch)
CREATE TABLE std03 (
    type int NOT NULL,
    funid int NOT NULL,
    content nvarchar(max),
    PRIMARY KEY (type, funid)
);

-- std04: report list (names by type/rptid)
CREATE TABLE std04 (
    type int NOT NULL,
    rptid int NOT NULL,
    rptname nvarchar(200),
    clsid int,
    PRIMARY KEY (type, rptid)
);

-- std05: report notes and update term by type/rptid (memo data)
CREATE TABLE std05 (
    type int NOT NULL,
    rptid int NOT NULL,
    updterm nvarchar(200),
    data nvarchar(max),
    PRIMARY KEY (type, rptid)
);

-- std06: report page layouts by type/rptid/page/version (memo content, sdsearch)
CREATE TABLE std06 (
    type int NOT NULL,
    rptid int NOT NULL,
    rptpage int NOT NULL,
    ver int NOT NULL,
    lastver int,
    content nvarchar(max),
    PRIMARY KEY (type, rptid, rptpage, ver)
);

-- std07: fields used by each report version
CREATE TABLE std07 (
    type int NOT NULL,
    rptid int NOT NULL,
    ver int NOT NULL,
    fldid int NOT NULL,
    PRIMARY KEY (type, rptid, ver, fldid)
);

-- std09: transfer/check definitions by type/funid/trsmk (memo trsdefine, sdsearch)
CREATE TABLE std09 (
    type int NOT NULL,
    funid int NOT NULL,
    trsmk int NOT NULL,
    trsdefine nvarchar(max),
    PRIMARY KEY (type, funid, trsmk)
);

-- std11: statistic items per publication type and function (sd17000 filters)
CREATE TABLE std11 (
    type int NOT NULL,
    funid int NOT NULL,
    fldid int NOT NULL,
    PRIMARY KEY (type, funid, fldid)
);

-- stc03: publication types
CREATE TABLE stc03 (
    type int NOT NULL,
    briefnm nvarchar(50),
    cname nvarchar(200),
    ename nvarchar(200),
    PRIMARY KEY (type)
);

-- stc06: compute term definitions (memo termexpress)
CREATE TABLE stc06 (
    termno int NOT NULL,
    showmk int,
    termexpress nvarchar(max),
    PRIMARY KEY (termno)
);

-- stc07: statistic item (field) definitions
CREATE TABLE stc07 (
    fldid int NOT NULL,
    chiname nvarchar(200),
    chiunit nvarchar(50),
    attr int,
    attr2 int,
    kinds int,
    clsid int,
    expressmk int,
    autocompyy int,
    autocode int,
    chkfld int,
    pointlen int,
    chkfrom float,
    chkto float,
    validyyf int,
    validmmf int,
    validyyt int,
    validmmt int,
    codetype1 int,
    codetype2 int,
    codetype3 int,
    codetype4 int,
    codetype5 int,
    codenm1 nvarchar(100),
    codenm2 nvarchar(100),
    codenm3 nvarchar(100),
    codenm4 nvarchar(100),
    codenm5 nvarchar(100),
    relfldid nvarchar(200),
    optexpress nvarchar(1000),
    fldformat nvarchar(100),
    descs nvarchar(2000),
    transdate int,
    reltext nvarchar(max),
    PRIMARY KEY (fldid)
);

-- stc09: code values per code type (names, sum ranges and terms)
CREATE TABLE stc09 (
    codetype int NOT NULL,
    codemk int NOT NULL,
    chiname nvarchar(200),
    descs nvarchar(1000),
    summk int,
    sumfrom int,
    sumto int,
    sumterm nvarchar(1000),
    sumterm2 nvarchar(1000),
    procseq int,
    showmk int,
    trsdate int,
    PRIMARY KEY (codetype, codemk)
);

-- stc12: processing period settings by cycle (seq), memo deftxt
CREATE TABLE stc12 (
    seq int NOT NULL,
    yy int,
    mm int,
    validdt int,
    deftxt nvarchar(max),
    PRIMARY KEY (seq)
);

-- stc13: business classes
CREATE TABLE stc13 (
    clsid int NOT NULL,
    PRIMARY KEY (clsid)
);

-- stc17: valid periods of code values per statistic item
CREATE TABLE stc17 (
    fldid int NOT NULL,
    codetype int NOT NULL,
    codemk int NOT NULL,
    ymf int,
    ymt int,
    PRIMARY KEY (fldid, codetype, codemk)
);

-- stc19: code hierarchy per code type (display order codeseq, level, parent)
CREATE TABLE stc19 (
    codetype int NOT NULL,
    codeseq int NOT NULL,
    codemk int,
    codenm nvarchar(200),
    codesub int,
    codelvl int,
    codepar int,
    PRIMARY KEY (codetype, codeseq)
);

-- stc20: statistic history notes (memo content1)
CREATE TABLE stc20 (
    hisdt int NOT NULL,
    hisseq int NOT NULL,
    hiskind int,
    fldcnt int,
    content1 nvarchar(max),
    PRIMARY KEY (hisdt, hisseq)
);

-- stc21: links of history notes to items/reports (kinds 1 item, 3 report)
CREATE TABLE stc21 (
    hisdt int NOT NULL,
    hisseq int NOT NULL,
    kinds int NOT NULL,
    types int NOT NULL,
    fldid int NOT NULL,
    PRIMARY KEY (hisdt, hisseq, kinds, types, fldid)
);

-- str01: table definitions (memo content with field layout)
CREATE TABLE str01 (
    tableid nvarchar(100) NOT NULL,
    cname nvarchar(200),
    clsid int,
    wrkid int,
    transdt int,
    content nvarchar(max),
    PRIMARY KEY (tableid)
);

-- srs05: survey period by kind
CREATE TABLE srs05 (
    kinds int NOT NULL,
    ym int,
    PRIMARY KEY (kinds)
);

-- ss_deinf: legal-person id/seal map (read through database slot 4 only)
CREATE TABLE ss_deinf (
    de_seal int NOT NULL,
    de_type int NOT NULL,
    de_idno nvarchar(20),
    de_fullname nvarchar(200),
    mapseal int,
    PRIMARY KEY (de_seal, de_type)
);

-- stl01: keyed-in record log read and cleared by sd17000
CREATE TABLE stl01 (
    fldid int NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    code5f int NOT NULL,
    PRIMARY KEY (fldid, yy, mm, dd, code5f)
);

-- stm02: statistic values (subCom.gM02)
CREATE TABLE stm02 (
    fldid int NOT NULL,
    code1 int NOT NULL,
    code2 int NOT NULL,
    code3 int NOT NULL,
    code4 int NOT NULL,
    code5 int NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    num float,
    premk nvarchar(50),
    postmk nvarchar(10),
    transdate int,
    PRIMARY KEY (fldid, code1, code2, code3, code4, code5, yy, mm, dd)
);

-- stw02: working copy of stm02, same columns (subCom.gW02)
CREATE TABLE stw02 (
    fldid int NOT NULL,
    code1 int NOT NULL,
    code2 int NOT NULL,
    code3 int NOT NULL,
    code4 int NOT NULL,
    code5 int NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    num float,
    premk nvarchar(50),
    postmk nvarchar(10),
    transdate int,
    PRIMARY KEY (fldid, code1, code2, code3, code4, code5, yy, mm, dd)
);

-- stm03: statistic text data (subCom.gM03)
CREATE TABLE stm03 (
    fldid int NOT NULL,
    code1 int NOT NULL,
    code2 int NOT NULL,
    code3 int NOT NULL,
    code4 int NOT NULL,
    code5 int NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    data nvarchar(max),
    transdate int,
    PRIMARY KEY (fldid, code1, code2, code3, code4, code5, yy, mm, dd)
);

-- stw03: working copy of stm03, same columns (subCom.gW03)
CREATE TABLE stw03 (
    fldid int NOT NULL,
    code1 int NOT NULL,
    code2 int NOT NULL,
    code3 int NOT NULL,
    code4 int NOT NULL,
    code5 int NOT NULL,
    yy int NOT NULL,
    mm int NOT NULL,
    dd int NOT NULL,
    data nvarchar(max),
    transdate int,
    PRIMARY KEY (fldid, code1, code2, code3, code4, code5, yy, mm, dd)
);

-- aam02: content texts and attachments per item key (sdContent; type 1-3 texts, 51+ attachments as base64)
CREATE TABLE aam02 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    type int NOT NULL,
    type_seq int NOT NULL,
    organ_id nvarchar(20),
    content nvarchar(max),
    post_mk int,
    fname nvarchar(260),
    user_id nvarchar(60),
    trans_date int,
    PRIMARY KEY (term, session1, srl, seq, unit_id, type, type_seq)
);

-- aam01: item master (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam01 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);

-- aam03: item detail (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam03 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);

-- aam09: item detail keyed without unit (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam09 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    PRIMARY KEY (term, session1, srl, seq)
);

-- aam10: item detail (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam10 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);

-- aam11: item detail (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam11 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);

-- aam12: item detail (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam12 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);

-- aam13: item detail (only the key columns sdContent.updateComKey rewrites are known)
CREATE TABLE aam13 (
    term int NOT NULL,
    session1 int NOT NULL,
    srl int NOT NULL,
    seq int NOT NULL,
    unit_id nvarchar(20) NOT NULL,
    PRIMARY KEY (term, session1, srl, seq, unit_id)
);
