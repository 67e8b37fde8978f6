-- The accounts-receivable module's own tables and stored procedures, as PostgreSQL functions of the
-- procedures' names (see stubs/sqlserver.sh). Columns come in the order the readers in src/ read them.

-- AR accounts (BARAcountName). ParentMe is the front office's company or agent.
CREATE TABLE DATA_ARAcountName (
    ID serial PRIMARY KEY, Parent int, ParentMe int, AccountName text, AccountNumber text,
    AccountType int, CreditLimit double precision, AccountCurrentcy int, Contact text, Phone text,
    Fax text, ARAdress1 text, ARTax text, IncludeBactch boolean, PermanentAccount boolean,
    LastRemiderSent timestamp, LastReminderText text, NguoiDung int, CapDo int, TGTN timestamp,
    Status int, FlagType int, NguoiDung2 int, TGTN2 timestamp, Code text, Code1 text,
    Store double precision, Store2 double precision, Store3 int, VIPCode text, Email text,
    Balance double precision);
CREATE FUNCTION DATA_ARAcountName_Load(mvarID int) RETURNS SETOF DATA_ARAcountName AS $$
    SELECT * FROM DATA_ARAcountName WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Insert(INOUT mvarID int,
        mvarParent int, mvarParentMe int, mvarAccountName text, mvarAccountNumber text,
        mvarAccountType int, mvarCreditLimit double precision, mvarAccountCurrentcy int,
        mvarContact text, mvarPhone text, mvarFax text, mvarARAdress1 text, mvarARTax text,
        mvarIncludeBactch boolean, mvarPermanentAccount boolean, mvarLastRemiderSent timestamp,
        mvarLastReminderText text, mvarNguoiDung int, mvarCapDo int, mvarTGTN timestamp,
        mvarStatus int, mvarFlagType int, mvarNguoiDung2 int, mvarTGTN2 timestamp, mvarCode text,
        mvarCode1 text, mvarStore double precision, mvarStore2 double precision, mvarStore3 int,
        mvarVIPCode text, mvarEmail text, mvarBalance double precision) AS $$
    INSERT INTO DATA_ARAcountName (
        Parent, ParentMe, AccountName, AccountNumber, AccountType, CreditLimit, AccountCurrentcy,
        Contact, Phone, Fax, ARAdress1, ARTax, IncludeBactch, PermanentAccount, LastRemiderSent,
        LastReminderText, NguoiDung, CapDo, TGTN, Status, FlagType, NguoiDung2, TGTN2, Code, Code1,
        Store, Store2, Store3, VIPCode, Email, Balance)
    VALUES (
        mvarParent, mvarParentMe, mvarAccountName, mvarAccountNumber, mvarAccountType,
        mvarCreditLimit, mvarAccountCurrentcy, mvarContact, mvarPhone, mvarFax, mvarARAdress1,
        mvarARTax, mvarIncludeBactch, mvarPermanentAccount, mvarLastRemiderSent,
        mvarLastReminderText, mvarNguoiDung, mvarCapDo, mvarTGTN, mvarStatus, mvarFlagType,
        mvarNguoiDung2, mvarTGTN2, mvarCode, mvarCode1, mvarStore, mvarStore2, mvarStore3,
        mvarVIPCode, mvarEmail, mvarBalance)
    RETURNING ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Update(mvarID int,
        mvarParent int, mvarParentMe int, mvarAccountName text, mvarAccountNumber text,
        mvarAccountType int, mvarCreditLimit double precision, mvarAccountCurrentcy int,
        mvarContact text, mvarPhone text, mvarFax text, mvarARAdress1 text, mvarARTax text,
        mvarIncludeBactch boolean, mvarPermanentAccount boolean, mvarLastRemiderSent timestamp,
        mvarLastReminderText text, mvarNguoiDung int, mvarCapDo int, mvarTGTN timestamp,
        mvarStatus int, mvarFlagType int, mvarNguoiDung2 int, mvarTGTN2 timestamp, mvarCode text,
        mvarCode1 text, mvarStore double precision, mvarStore2 double precision, mvarStore3 int,
        mvarVIPCode text, mvarEmail text, mvarBalance double precision) RETURNS void AS $$
    UPDATE DATA_ARAcountName SET
        Parent = mvarParent, ParentMe = mvarParentMe, AccountName = mvarAccountName,
        AccountNumber = mvarAccountNumber, AccountType = mvarAccountType,
        CreditLimit = mvarCreditLimit, AccountCurrentcy = mvarAccountCurrentcy,
        Contact = mvarContact, Phone = mvarPhone, Fax = mvarFax, ARAdress1 = mvarARAdress1,
        ARTax = mvarARTax, IncludeBactch = mvarIncludeBactch,
        PermanentAccount = mvarPermanentAccount, LastRemiderSent = mvarLastRemiderSent,
        LastReminderText = mvarLastReminderText, NguoiDung = mvarNguoiDung, CapDo = mvarCapDo,
        TGTN = mvarTGTN, Status = mvarStatus, FlagType = mvarFlagType, NguoiDung2 = mvarNguoiDung2,
        TGTN2 = mvarTGTN2, Code = mvarCode, Code1 = mvarCode1, Store = mvarStore,
        Store2 = mvarStore2, Store3 = mvarStore3, VIPCode = mvarVIPCode, Email = mvarEmail,
        Balance = mvarBalance
    WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Delete(mvarID int) RETURNS void AS $$
    DELETE FROM DATA_ARAcountName WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Delete_ByParent(mvarParent int) RETURNS void AS $$
    DELETE FROM DATA_ARAcountName WHERE Parent = mvarParent $$ LANGUAGE sql;

CREATE FUNCTION DATA_ARAcountName_Load_All() RETURNS SETOF DATA_ARAcountName AS $$
    SELECT * FROM DATA_ARAcountName ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Load_ByParent(mvarParent int) RETURNS SETOF DATA_ARAcountName AS $$
    SELECT * FROM DATA_ARAcountName WHERE Parent = mvarParent ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_Check_ByParentMe(mvarParentMe int) RETURNS int AS $$
    SELECT count(*)::int FROM DATA_ARAcountName WHERE ParentMe = mvarParentMe $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARAcountName_CheckStaus_ByParentMe(mvarParentMe int) RETURNS int AS $$
    SELECT Status FROM DATA_ARAcountName WHERE ParentMe = mvarParentMe ORDER BY ID LIMIT 1 $$ LANGUAGE sql;

-- Ledger lines (BARDetails). AccountName holds the account's ID.
CREATE TABLE DATA_ARDetails (
    ID serial PRIMARY KEY, Parent int, ParentMe int, AccountName int, FolioID int, InHouse int,
    Debitor int, DebitorOrigin int, GuestName text, NgayThang timestamp, Description text,
    Debit double precision, Credit double precision, Compress int, TypeCode int, NguoiDung int,
    CapDo int, TGTN timestamp, NguoiDung2 int, TGTN2 timestamp, GhiChu text, Invoice text,
    Status int, FlagType int, Code1 text, Code2 text, Store1 double precision, Store2 int,
    Adjustment text, StatusAccount int, InvoiceID int);
CREATE FUNCTION DATA_ARDetails_Load(mvarID int) RETURNS SETOF DATA_ARDetails AS $$
    SELECT * FROM DATA_ARDetails WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Insert(INOUT mvarID int,
        mvarParent int, mvarParentMe int, mvarAccountName int, mvarFolioID int, mvarInHouse int,
        mvarDebitor int, mvarDebitorOrigin int, mvarGuestName text, mvarNgayThang timestamp,
        mvarDescription text, mvarDebit double precision, mvarCredit double precision,
        mvarCompress int, mvarTypeCode int, mvarNguoiDung int, mvarCapDo int, mvarTGTN timestamp,
        mvarNguoiDung2 int, mvarTGTN2 timestamp, mvarGhiChu text, mvarInvoice text, mvarStatus int,
        mvarFlagType int, mvarCode1 text, mvarCode2 text, mvarStore1 double precision,
        mvarStore2 int, mvarAdjustment text, mvarStatusAccount int, mvarInvoiceID int) AS $$
    INSERT INTO DATA_ARDetails (
        Parent, ParentMe, AccountName, FolioID, InHouse, Debitor, DebitorOrigin, GuestName,
        NgayThang, Description, Debit, Credit, Compress, TypeCode, NguoiDung, CapDo, TGTN,
        NguoiDung2, TGTN2, GhiChu, Invoice, Status, FlagType, Code1, Code2, Store1, Store2,
        Adjustment, StatusAccount, InvoiceID)
    VALUES (
        mvarParent, mvarParentMe, mvarAccountName, mvarFolioID, mvarInHouse, mvarDebitor,
        mvarDebitorOrigin, mvarGuestName, mvarNgayThang, mvarDescription, mvarDebit, mvarCredit,
        mvarCompress, mvarTypeCode, mvarNguoiDung, mvarCapDo, mvarTGTN, mvarNguoiDung2, mvarTGTN2,
        mvarGhiChu, mvarInvoice, mvarStatus, mvarFlagType, mvarCode1, mvarCode2, mvarStore1,
        mvarStore2, mvarAdjustment, mvarStatusAccount, mvarInvoiceID)
    RETURNING ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Update(mvarID int,
        mvarParent int, mvarParentMe int, mvarAccountName int, mvarFolioID int, mvarInHouse int,
        mvarDebitor int, mvarDebitorOrigin int, mvarGuestName text, mvarNgayThang timestamp,
        mvarDescription text, mvarDebit double precision, mvarCredit double precision,
        mvarCompress int, mvarTypeCode int, mvarNguoiDung int, mvarCapDo int, mvarTGTN timestamp,
        mvarNguoiDung2 int, mvarTGTN2 timestamp, mvarGhiChu text, mvarInvoice text, mvarStatus int,
        mvarFlagType int, mvarCode1 text, mvarCode2 text, mvarStore1 double precision,
        mvarStore2 int, mvarAdjustment text, mvarStatusAccount int, mvarInvoiceID int) RETURNS void AS $$
    UPDATE DATA_ARDetails SET
        Parent = mvarParent, ParentMe = mvarParentMe, AccountName = mvarAccountName,
        FolioID = mvarFolioID, InHouse = mvarInHouse, Debitor = mvarDebitor,
        DebitorOrigin = mvarDebitorOrigin, GuestName = mvarGuestName, NgayThang = mvarNgayThang,
        Description = mvarDescription, Debit = mvarDebit, Credit = mvarCredit,
        Compress = mvarCompress, TypeCode = mvarTypeCode, NguoiDung = mvarNguoiDung,
        CapDo = mvarCapDo, TGTN = mvarTGTN, NguoiDung2 = mvarNguoiDung2, TGTN2 = mvarTGTN2,
        GhiChu = mvarGhiChu, Invoice = mvarInvoice, Status = mvarStatus, FlagType = mvarFlagType,
        Code1 = mvarCode1, Code2 = mvarCode2, Store1 = mvarStore1, Store2 = mvarStore2,
        Adjustment = mvarAdjustment, StatusAccount = mvarStatusAccount, InvoiceID = mvarInvoiceID
    WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Delete(mvarID int) RETURNS void AS $$
    DELETE FROM DATA_ARDetails WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Delete_ByParent(mvarParent int) RETURNS void AS $$
    DELETE FROM DATA_ARDetails WHERE Parent = mvarParent $$ LANGUAGE sql;

-- The list procedures return the lines without Status, as BARColDetails reads them.
CREATE VIEW DATA_ARDetails_List AS SELECT
    ID, Parent, ParentMe, AccountName, FolioID, InHouse, Debitor, DebitorOrigin, GuestName,
    NgayThang, Description, Debit, Credit, Compress, TypeCode, NguoiDung, CapDo, TGTN,
    NguoiDung2, TGTN2, GhiChu, Invoice, FlagType, Code1, Code2, Store1, Store2, Adjustment,
    StatusAccount, InvoiceID
    FROM DATA_ARDetails;
CREATE FUNCTION DATA_ARDetails_Load_All() RETURNS SETOF DATA_ARDetails_List AS $$
    SELECT * FROM DATA_ARDetails_List ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Load_ByParent(mvarParent int) RETURNS SETOF DATA_ARDetails_List AS $$
    SELECT * FROM DATA_ARDetails_List WHERE Parent = mvarParent ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Load_ByAccountName(mvarAccountName int)
        RETURNS SETOF DATA_ARDetails_List AS $$
    SELECT * FROM DATA_ARDetails_List WHERE AccountName = mvarAccountName ORDER BY ID $$ LANGUAGE sql;
-- Both days are included, whatever their time of day.
CREATE FUNCTION DATA_ARDetails_Load_ByNgayThang(mvarNgayDau timestamp, mvarNgayCuoi timestamp)
        RETURNS SETOF DATA_ARDetails_List AS $$
    SELECT * FROM DATA_ARDetails_List
    WHERE NgayThang >= date_trunc('day', mvarNgayDau)
        AND NgayThang < date_trunc('day', mvarNgayCuoi) + interval '1 day'
    ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARDetails_Load_ByNgayThangAccountName(mvarNgayDau timestamp,
        mvarNgayCuoi timestamp, mvarAccountName int) RETURNS SETOF DATA_ARDetails_List AS $$
    SELECT * FROM DATA_ARDetails_Load_ByNgayThang(mvarNgayDau, mvarNgayCuoi)
    WHERE AccountName = mvarAccountName $$ LANGUAGE sql;

-- The front office's folios charged to a debitor that has an AR account and not yet in
-- DATA_ARDetails. 1 January 1900 leaves that side of the date range open.
CREATE FUNCTION AR_Details_ImportFromFO(mvarNgayDau timestamp, mvarNgayCuoi timestamp)
        RETURNS TABLE (AccountName text, AccountNumber text, GuestName text, FolioID int,
            InHouse int, Debitor int, NgayThang timestamp, Amount double precision, Invoice text,
            AccountID int) AS $$
    SELECT a.AccountName, a.AccountNumber, f.GuestName, f.ID, f.InHouse, f.Debitor, f.NgayThang,
        f.Amount, f.Invoice, a.ID
    FROM DATA_FOFolio f JOIN DATA_ARAcountName a ON a.ParentMe = f.Debitor
    WHERE (mvarNgayDau = '1900-01-01' OR f.NgayThang >= date_trunc('day', mvarNgayDau))
        AND (mvarNgayCuoi = '1900-01-01'
            OR f.NgayThang < date_trunc('day', mvarNgayCuoi) + interval '1 day')
        AND NOT EXISTS (SELECT 1 FROM DATA_ARDetails d WHERE d.FolioID = f.ID)
    ORDER BY f.ID $$ LANGUAGE sql;

-- An account's balance is the sum of Debit - Credit over its lines.
CREATE VIEW AR_AccountSummary AS
    SELECT a.AccountName,
        coalesce((SELECT sum(d.Debit - d.Credit) FROM DATA_ARDetails d WHERE d.AccountName = a.ID), 0)
            AS Balance,
        c.Ten AS Currency, a.Contact, a.ARAdress1, a.Status, t.Ten AS Type, a.VIPCode,
        a.AccountNumber, a.ID, a.Parent, a.AccountType, a.CreditLimit
    FROM DATA_ARAcountName a
        LEFT JOIN DMUC_CHDonViTienTe c ON c.ID = a.AccountCurrentcy
        LEFT JOIN DMUC_CHPhanLoaiKhachHang t ON t.ID = a.AccountType;
-- "By" matches the whole value and "Like" a part of it, both without regard to case; mvarBalance
-- keeps the accounts whose balance is at least that much.
CREATE FUNCTION AR_AccountSummary_ByAccountID(mvarID int) RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION AR_AccountSummary_ByAccountName(mvarAccountName text, mvarBalance double precision)
        RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary
    WHERE lower(AccountName) = lower(mvarAccountName) AND Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION AR_AccountSummary_LikeAccountName(mvarAccountName text, mvarBalance double precision)
        RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary
    WHERE strpos(lower(AccountName), lower(mvarAccountName)) > 0 AND Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION AR_AccountSummary_ByAccountNumber(mvarAccountNumber text,
        mvarBalance double precision) RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary
    WHERE lower(AccountNumber) = lower(mvarAccountNumber) AND Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION AR_AccountSummary_LikeAccountNumber(mvarAccountNumber text,
        mvarBalance double precision) RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary
    WHERE strpos(lower(AccountNumber), lower(mvarAccountNumber)) > 0 AND Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;
CREATE FUNCTION AR_AccountSummary_ByAccountType(mvarAccountType int, mvarBalance double precision)
        RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary WHERE AccountType = mvarAccountType AND Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;
-- Called with and without mvarBalance: without it every account is listed.
CREATE FUNCTION AR_AccountSummary_All(mvarBalance double precision DEFAULT NULL)
        RETURNS SETOF AR_AccountSummary AS $$
    SELECT * FROM AR_AccountSummary WHERE mvarBalance IS NULL OR Balance >= mvarBalance
    ORDER BY ID $$ LANGUAGE sql;

-- The transfer log (BARTranferTracer).
CREATE TABLE DATA_ARTranferTracer (
    ID serial PRIMARY KEY, Parent int, NgayThang timestamp, NguoiDung int, TGTN timestamp, GhiChu text);
CREATE FUNCTION DATA_ARTranferTracer_Load(mvarID int) RETURNS SETOF DATA_ARTranferTracer AS $$
    SELECT * FROM DATA_ARTranferTracer WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARTranferTracer_Insert(INOUT mvarID int,
        mvarParent int, mvarNgayThang timestamp, mvarNguoiDung int, mvarTGTN timestamp, mvarGhiChu text) AS $$
    INSERT INTO DATA_ARTranferTracer (Parent, NgayThang, NguoiDung, TGTN, GhiChu)
    VALUES (mvarParent, mvarNgayThang, mvarNguoiDung, mvarTGTN, mvarGhiChu)
    RETURNING ID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARTranferTracer_Update(mvarID int,
        mvarParent int, mvarNgayThang timestamp, mvarNguoiDung int, mvarTGTN timestamp, mvarGhiChu text) RETURNS void AS $$
    UPDATE DATA_ARTranferTracer SET Parent = mvarParent, NgayThang = mvarNgayThang,
        NguoiDung = mvarNguoiDung, TGTN = mvarTGTN, GhiChu = mvarGhiChu
    WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARTranferTracer_Delete(mvarID int) RETURNS void AS $$
    DELETE FROM DATA_ARTranferTracer WHERE ID = mvarID $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARTranferTracer_Delete_ByParent(mvarParent int) RETURNS void AS $$
    DELETE FROM DATA_ARTranferTracer WHERE Parent = mvarParent $$ LANGUAGE sql;
CREATE FUNCTION DATA_ARTranferTracer_LastTransfer() RETURNS timestamp AS $$
    SELECT max(NgayThang) FROM DATA_ARTranferTracer $$ LANGUAGE sql;

-- The balance (Debit - Credit over its lines) of the account of a front-office company or agent;
-- 0 when there is none.
CREATE FUNCTION DATA_ARAcountName_GetBalance_ByParentMe(mvarParentMe int) RETURNS double precision AS $$
    SELECT coalesce(sum(d.Debit - d.Credit), 0)
    FROM DATA_ARAcountName a JOIN DATA_ARDetails d ON d.AccountName = a.ID
    WHERE a.ParentMe = mvarParentMe $$ LANGUAGE sql;
