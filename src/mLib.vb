''' <summary>
''' Holds constants and module-level values shared across the program: date and number format
''' strings, the floor date ZENLETEC_MIN_DATE that stands in for database nulls (GetObject maps null
''' dates to it), an error code, table names that data classes join with suffixes such as _Load to
''' form stored procedure names, grid column headings, and byte codes for print categories.
''' ADD_NEW_ITEM marks a list row used for adding a new item. The mID payment values are Public
''' variables rather than constants, so any code can change them at run time and every reader sees
''' the change.
''' </summary>
Module mLib
    Public Const ADD_NEW_ITEM = "ZENLETEC_ADDNEW" 'dung de nhan biet 1 dong add new item trong cac bang liet ke
    Public Const FORMAT_DATE = "MM/dd/yyyy"
    Public Const FORMAT_DATE_TIME = "ddMMMyyyy hh:mm"
    Public Const FORMAT_NUMBER = "###,###,###,###.00"
    Public Const FORMAT_NUMBER_VN = "###,###,###,###"
    Public Const FORMAT_CURRENTCY = "############.##"
    Public Const ZENLETEC_MIN_DATE As Date = #1/1/1900#
    Public Const ZENLETEC_ERR_CODE = -1
    Public mIDCash As Integer = 1
    Public mIDCreditCard As Integer = 2
    Public mIDOOO As Integer = 3
    Public mIDOOS As Integer = 4
    Public Const ID_PARENT_DUMP_ROOM = 1


    'Table name
    Public Const TABLE_AR_Details = "DATA_ARDetails"
    Public Const TABLE_AR_AccountName = "DATA_ARAcountName"
    Public Const TABLE_AR_ReminderLetter = "DATA_ARReminderLetter"

    Public Const TABLE_Reservation = "DATA_FOReservation"
    Public Const TABLE_Guest = "DATA_FOGuest"
    Public Const TABLE_HangHoaDichVu = "DMUC_CHHangHoaDichVu"
    Public Const TABLE_NhomHang = "DMUC_CHNhomHang"
    Public Const TABLE_GuestType = "DMUC_FOGuestType"
    Public Const TABLE_GuestLanguages = "DMUC_CHGuestLanguages"
    Public Const TABLE_GuestTitle = "DMUC_FOGuestTitle"
    Public Const TABLE_CCMadeBy = "DMUC_CHCreditCardMadeBy"
    Public Const TABLE_RateCode = "DMUC_FORateCode"
    Public Const TABLE_DonViTienTe = "DMUC_CHDonViTienTe"
    Public Const TABLE_PhanLoaiKhachHang = "DMUC_CHPhanLoaiKhachHang"
    Public Const TABLE_LoaiPhong = "DMUC_FOLoaiPhong"
    Public Const TABLE_GuestSource = "DMUC_FOGuestSource"
    Public Const TABLE_CHQuocGia = "DMUC_CHQuocGia"
    Public Const TABLE_KhachHang = "DMUC_CHKhachHang"
    Public Const TABLE_ReserMarket = "DMUC_FOReservationMarket"
    Public Const TABLE_ReservType = "DMUC_FOReservationType"
    Public Const TABLE_ReservSource = "DMUC_FOReservationSource"
    Public Const TABLE_DiscountReason = "DMUC_FODiscountReason"
    Public Const TABLE_DiscountAuthority = "DMUC_FODiscountAuthority"
    Public Const TABLE_PaymentMethod = "DMUC_CHPaymentMethod"
    Public Const TABLE_Packages = "DMUC_FOPackages"
    Public Const TABLE_Special = "DMUC_FOSpecial"

    Public Const TABLE_GiaoDichMiniBar = "DATA_FOGiaoDichHangHoaMiniBar"
    Public Const TABLE_GiaoDichGiatLa = "DATA_GiaoDichQuanAoGiatLa"
    Public Const TABLE_GiaoDichHangHoaDichVuKhac = "DATA_GiaoDichHangHoaDichVuKhac"

    Public Const TABLE_ChiTietGiaoDichMiniBar = "DATA_FOChiTietGiaoDichMiniBar"
    Public Const TABLE_ChiTietGiaoDichGiatLa = "DATA_FOChiTietGiaoDichLaundry"
    Public Const TABLE_ChiTietGiaoDichHangHoaDichVuKhac = "DATA_FOChiTietGiaoDichHangHoaDichVuKhac"
    'GRID COLUMN'S NAME             
    Public Const GRID_COL_FIRST_NAME = "First Name"
    Public Const GRID_COL_LAST_NAME = "Last Name"
    Public Const GRID_COL_ROOM_NO = "Room"
    Public Const GRID_COL_ROOM_TYPE = "Room Type"
    Public Const GRID_COL_ARRIVAL = "Arrival"
    Public Const GRID_COL_DEPARTURE = "Departure"
    Public Const GRID_COL_STATUS = "Status"
    Public Const GRID_COL_AGENT_COMPANY = "Agent/Company"

    'print room
    Public Const ID_PRINT_ROOM_CHARGE As Byte = 0
    Public Const ID_PRINT_ROOM_TELEPHONE As Byte = 1
    Public Const ID_PRINT_ROOM_MINIBAR As Byte = 2
    Public Const ID_PRINT_ROOM_LAUNDRY As Byte = 3
    Public Const ID_PRINT_ROOM_RESTAURANT As Byte = 4
    Public Const ID_PRINT_ROOM_OTHER As Byte = 5
End Module
