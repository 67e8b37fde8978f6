-- Stand-in for the host hotel system's own database: the tables and procedures that the AR
-- procedures and the maker's libraries (stubs/) read, in their plainest form.

-- SQL Server has GETDATE() built in (BSHSubFunctions.GetServeDate sends SELECT GETDATE()).
CREATE FUNCTION GETDATE() RETURNS timestamp AS $$ SELECT localtimestamp(3) $$ LANGUAGE sql;

-- Catalogs loaded by BLData60.BLIndex: account types and currencies.
CREATE TABLE DMUC_CHPhanLoaiKhachHang (ID serial PRIMARY KEY, Ten text);
CREATE FUNCTION DMUC_CHPhanLoaiKhachHang_Load(mvarID int) RETURNS SETOF DMUC_CHPhanLoaiKhachHang AS $$
    SELECT * FROM DMUC_CHPhanLoaiKhachHang WHERE ID = mvarID $$ LANGUAGE sql;
CREATE TABLE DMUC_CHDonViTienTe (ID serial PRIMARY KEY, Ten text);
CREATE FUNCTION DMUC_CHDonViTienTe_Load(mvarID int) RETURNS SETOF DMUC_CHDonViTienTe AS $$
    SELECT * FROM DMUC_CHDonViTienTe WHERE ID = mvarID $$ LANGUAGE sql;

-- Users, loaded by BNH_SECURYTY05.BSNguoiDung.
CREATE TABLE DMUC_CHNguoiDung (ID serial PRIMARY KEY, UserName text);
CREATE FUNCTION DMUC_CHNguoiDung_Load(mvarID int) RETURNS SETOF DMUC_CHNguoiDung AS $$
    SELECT * FROM DMUC_CHNguoiDung WHERE ID = mvarID $$ LANGUAGE sql;

-- The action log written by BSHotelSercurity.BSTheoDoiHanhDong.
CREATE TABLE DATA_CHTheoDoiHanhDong (ID serial PRIMARY KEY, NguoiDung int, ObjectID int,
    ActionID int, TableID int, NgayThang timestamp);
CREATE FUNCTION DATA_CHTheoDoiHanhDong_Insert(mvarNguoiDung int, mvarObjectID int, mvarActionID int,
        mvarTableID int, mvarNgayThang timestamp) RETURNS void AS $$
    INSERT INTO DATA_CHTheoDoiHanhDong (NguoiDung, ObjectID, ActionID, TableID, NgayThang)
    VALUES (mvarNguoiDung, mvarObjectID, mvarActionID, mvarTableID, mvarNgayThang) $$ LANGUAGE sql;

-- The front office's folios; Debitor is the company or agent the folio is charged to.
CREATE TABLE DATA_FOFolio (ID serial PRIMARY KEY, GuestName text, InHouse int, Debitor int,
    NgayThang timestamp, Amount double precision, Invoice text);
