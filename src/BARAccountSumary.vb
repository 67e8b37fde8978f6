''' <summary>
''' One line of an account summary: the account with its balance and the names of its currency and
''' type. Built by BARColAccountSumary's loaders and by BARAcountName.Cast.
''' </summary>
Public Class BARAccountSumary
    Inherits BLData60.ZENLETECBaseDataClass
    ''' <summary>
    ''' Shared by every instance: the running number of BARAccountSumary objects constructed in the
    ''' process. It rises once per constructor call and never falls.
    ''' </summary>
    Private Shared mvarCount As Integer
    ''' <summary>
    ''' The value mvarCount had when this instance was built, so each object keeps its own sequence
    ''' number. For example, the first object made gets 1 and the third gets 3.
    ''' </summary>
    Private mvarCountMe As Integer
    Private mvarID As Integer
    Private mvarParent As Integer
    ''' <summary>
    ''' The string fields start as "" rather than Nothing, so a summary whose loader never sets them
    ''' still reads as empty text.
    ''' </summary>
    Private mvarAccountName As String = ""
    Private mvarAccountNumber As String = ""
    Private mvarAccountType As Integer
    Private mvarAddress As String = ""
    Private mvarBalance As Double
    Private mvarContactPerson As String = ""
    Private mvarCreditLimit As Double
    Private mvarCurrency As String = ""
    ''' <summary>
    ''' Uses BARAcountName's TypeStatus, so a summary shares the account's status values; left
    ''' unset, it holds that enum's zero value.
    ''' </summary>
    Private mvarStatus As BARAcountName.TypeStatus
    Private mvarType As String = ""
    Private mvarVIPCode As String = ""
    ''' <summary>
    ''' Not a number of items: it returns this instance's construction number from mvarCountMe and
    ''' cannot be set.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Count = mvarCountMe
        End Get
    End Property
    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property
    Public Property Parent() As Integer
        Get
            Parent = mvarParent
        End Get
        Set(ByVal Value As Integer)
            mvarParent = Value
        End Set
    End Property
    Public Property AccountName() As String
        Get
            AccountName = mvarAccountName
        End Get
        Set(ByVal Value As String)
            mvarAccountName = Value
        End Set
    End Property
    Public Property AccountNumber() As String
        Get
            AccountNumber = mvarAccountNumber
        End Get
        Set(ByVal Value As String)
            mvarAccountNumber = Value
        End Set
    End Property
    Public Property AccountType() As Integer
        Get
            AccountType = mvarAccountType
        End Get
        Set(ByVal Value As Integer)
            mvarAccountType = Value
        End Set
    End Property
    Public Property Address() As String
        Get
            Address = mvarAddress
        End Get
        Set(ByVal Value As String)
            mvarAddress = Value
        End Set
    End Property
    Public Property Balance() As Double
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Double)
            mvarBalance = Value
        End Set
    End Property
    Public Property ContactPerson() As String
        Get
            ContactPerson = mvarContactPerson
        End Get
        Set(ByVal Value As String)
            mvarContactPerson = Value
        End Set
    End Property
    Public Property CreditLimit() As Double
        Get
            CreditLimit = mvarCreditLimit
        End Get
        Set(ByVal Value As Double)
            mvarCreditLimit = Value
        End Set
    End Property
    Public Property Currency() As String
        Get
            Currency = mvarCurrency
        End Get
        Set(ByVal Value As String)
            mvarCurrency = Value
        End Set
    End Property
    Public Property Status() As BARAcountName.TypeStatus
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As BARAcountName.TypeStatus)
            mvarStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds a type as text beside the integer AccountType; neither setter checks that the two
    ''' agree.
    ''' </summary>
    Public Property Type() As String
        Get
            Type = mvarType
        End Get
        Set(ByVal Value As String)
            mvarType = Value
        End Set
    End Property
    Public Property VIPCode() As String
        Get
            VIPCode = mvarVIPCode
        End Get
        Set(ByVal Value As String)
            mvarVIPCode = Value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        ' The shared counter is raised before it is copied, so numbering starts at 1, not 0.
        mvarCount += 1
        mvarCountMe = mvarCount
    End Sub
End Class
