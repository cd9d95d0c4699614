' Two classes describe one column of a data row as a name and a value, plus flags and parameters
' for foreign keys, voucher numbers, generated IDs and nested lists. Each constructor overload
' fills only the fields for its purpose and leaves the rest at their defaults, and the read-only
' properties expose them unchanged afterwards. ColumnNameValue holds a list of
' ColumnNameValueChild and ColumnNameValueChild holds a list of ColumnNameValue, so the two can
' nest inside each other to any depth. Apart from the element type of that list, the two classes
' have the same fields, constructors and properties.
Namespace ColumnName
    ''' <summary>
    ''' Has no setters, so whatever a constructor stores is what every property returns for the life
    ''' of the object.
    ''' </summary>
    Public Class ColumnNameValue
        Private sColumnName As String = String.Empty
        Private sColumnValue As String = String.Empty
        Private sColumnUserData As String = String.Empty
        Private sPrefix As String = String.Empty
        Private sSuffix As String = String.Empty
        Private bFKey As Boolean = False
        Private bGenVchNumber As Boolean = False
        Private bGenerateID As Boolean = False
        ''' <summary>
        ''' Numeric fields have no initializer, so VoucherID, NoOfChar and Base read 0 unless the
        ''' matching constructor sets them.
        ''' </summary>
        Private iVoucherID As Integer
        ''' <summary>
        ''' Unlike the other string fields, this one and the start and end dates have no
        ''' String.Empty initializer, so they stay Nothing unless the voucher constructor runs.
        ''' </summary>
        Private dtVoucherDate As String
        Private strYMD As String = String.Empty
        Private iNoOfChar As Integer
        Private iBase As Integer
        Private bIsList As Boolean = False
        ''' <summary>
        ''' Holds the reference the list constructor receives, so List returns that same list object
        ''' and stays Nothing for every other overload.
        ''' </summary>
        Private TList As List(Of ColumnNameValueChild)
        Private dtStartDate As String
        Private dtEndDate As String

        ''this overlaoded method used for creating list object of child
        Public Sub New(ByVal sColName As String, ByVal IsList As Boolean, ByVal listColumnNameValue As IList(Of ColumnNameValueChild))
            ' IsList is taken from the caller as given and is not derived from the list, so IsList
            ' can be True while List is Nothing, or False while a list is present.
            sColumnName = sColName
            bIsList = IsList
            TList = listColumnNameValue
        End Sub

        ''This overloaded method used for Fkey purpose only
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean)
            sColumnName = sColName
            sColumnValue = sColValue
            bFKey = bIsFKey
        End Sub

        ''' <summary>
        ''' Same as the three-argument foreign-key overload, but also stores text for the Prefix and
        ''' Suffix properties; every other overload leaves both as String.Empty.
        ''' </summary>
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean, ByVal strPrefix As String, ByVal strSuffix As String)
            sColumnName = sColName
            sColumnValue = sColValue
            bFKey = bIsFKey
            sPrefix = strPrefix
            sSuffix = strSuffix
        End Sub


        ''This overloaded method used for noneFkey purpose only
        Public Sub New(ByVal sColName As String, ByVal sColValue As String)
            sColumnName = sColName
            sColumnValue = sColValue
        End Sub

        ''This overloaded method used for storing userdata against row value
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal sUserData As String)
            ' Differs from the foreign-key overload only in the type of its third argument, so
            ' passing a String picks this overload and passing a Boolean picks the foreign-key
            ' one.
            sColumnName = sColName
            sColumnValue = sColValue
            sColumnUserData = sUserData
        End Sub

#Region "Voucher generation function"
        ''' <summary>
        ''' ColumnValue is set to an empty string here, and only the voucher fields are filled; FKey
        ''' and GenerateID stay False.
        ''' </summary>
        Public Sub New(ByVal sColName As String, ByVal bGenerateVchNumber As Boolean, ByVal iVchID As Integer, ByVal dtVchDate As String, ByVal strVchYMD As String, ByVal dtStartDt As String, ByVal dtEndDt As String)
            sColumnName = sColName
            sColumnValue = ""
            bGenVchNumber = bGenerateVchNumber
            iVoucherID = iVchID
            dtVoucherDate = dtVchDate
            strYMD = strVchYMD
            dtStartDate = dtStartDt
            dtEndDate = dtEndDt
        End Sub
#End Region

        ''New Overloaded method for GENERATING[generate] ID[masterID]
        Public Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal bGenID As Boolean, ByVal iNumberBase As Integer)
            ' ColumnValue keeps its String.Empty default here, and the caller's Boolean becomes
            ' GenerateID.
            sColumnName = sColName
            bGenerateID = bGenID
            iNoOfChar = iNoOfCharacter
            iBase = iNumberBase
        End Sub

        ''New Overloaded method for GENERATING[generate] ID[masterID]
        Public Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal iNumberBase As Integer)
            ' Has no Boolean flag, so GenerateID stays False even though NoOfChar and Base are
            ' set; calling New("Code", 6, 10) gives NoOfChar 6, Base 10, GenerateID False.
            sColumnName = sColName
            sColumnValue = ""
            iNoOfChar = iNoOfCharacter
            iBase = iNumberBase
        End Sub

#Region "Properties"
        Public ReadOnly Property ColumnName() As String
            Get
                Return sColumnName
            End Get
        End Property

        Public ReadOnly Property ColumnValue() As String
            Get
                Return sColumnValue
            End Get
        End Property

        Public ReadOnly Property ColumnUserData() As String
            Get
                Return sColumnUserData
            End Get
        End Property

        Public ReadOnly Property FKey() As Boolean
            Get
                Return bFKey
            End Get
        End Property

        Public ReadOnly Property GenerateVchNumber() As Boolean
            Get
                Return bGenVchNumber
            End Get
        End Property

        Public ReadOnly Property VoucherYMD() As String
            Get
                Return strYMD
            End Get
        End Property

        Public ReadOnly Property GenerateID() As Boolean
            Get
                Return bGenerateID
            End Get
        End Property

        ''' <summary>
        ''' Reads 0 for any object built without the voucher constructor.
        ''' </summary>
        Public ReadOnly Property VoucherID() As Integer
            Get
                Return iVoucherID
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing, not an empty string, unless the voucher constructor was used, so
        ''' callers that expect text must check for Nothing.
        ''' </summary>
        Public ReadOnly Property VoucherDate() As String
            Get
                Return dtVoucherDate
            End Get
        End Property
        Public ReadOnly Property StartDate() As String
            Get
                Return dtStartDate
            End Get
        End Property
        Public ReadOnly Property EndDate() As String
            Get
                Return dtEndDate
            End Get
        End Property
        ''' <summary>
        ''' Set only by the two ID overloads and 0 otherwise.
        ''' </summary>
        Public ReadOnly Property NoOfChar() As Integer
            Get
                Return iNoOfChar
            End Get
        End Property

        ''' <summary>
        ''' Set only by the two ID overloads; any other overload leaves it at 0.
        ''' </summary>
        Public ReadOnly Property Base() As Integer
            Get
                Return iBase
            End Get
        End Property

        Public ReadOnly Property Prefix() As String
            Get
                Return sPrefix
            End Get
        End Property

        Public ReadOnly Property Suffix() As String
            Get
                Return sSuffix
            End Get
        End Property

        Public ReadOnly Property IsList() As Boolean
            Get
                Return bIsList
            End Get
        End Property

        ''' <summary>
        ''' Exposes the stored list itself, so a caller that adds or removes items through it
        ''' changes the list this object reports.
        ''' </summary>
        Public ReadOnly Property List() As IList(Of ColumnNameValueChild)
            Get
                Return TList
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Holds the same column data as ColumnNameValue, but its list holds ColumnNameValue objects,
    ''' which lets a parent column carry child rows that themselves carry columns.
    ''' </summary>
    Public Class ColumnNameValueChild

        Private sColumnName As String = String.Empty
        Private sColumnValue As String = String.Empty
        Private sColumnUserData As String = String.Empty
        Private sPrefix As String = String.Empty
        Private sSuffix As String = String.Empty
        Private bFKey As Boolean = False
        Private bGenVchNumber As Boolean = False
        Private bGenerateID As Boolean = False
        Private iVoucherID As Integer
        Private dtVoucherDate As String
        Private strYMD As String = String.Empty
        Private iNoOfChar As Integer
        Private iBase As Integer
        Private bIsList As Boolean = False
        ''' <summary>
        ''' Typed in the opposite direction to the parent's list, which is what closes the nesting
        ''' between the two classes.
        ''' </summary>
        Private TList As List(Of ColumnNameValue)
        Private dtStartDate As String
        Private dtEndDate As String

        ''this overlaoded method used for creating list object of child
        Public Sub New(ByVal sColName As String, ByVal IsList As Boolean, ByVal listColumnNameValue As IList(Of ColumnNameValue))
            ' As in the parent class, the flag is stored independently of whether a list is
            ' actually supplied.
            sColumnName = sColName
            bIsList = IsList
            TList = listColumnNameValue
        End Sub

        ''This overloaded method used for Fkey purpose only
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean)
            sColumnName = sColName
            sColumnValue = sColValue
            bFKey = bIsFKey
        End Sub

        ''' <summary>
        ''' Prefix and Suffix are filled only by this overload; all others leave them as
        ''' String.Empty.
        ''' </summary>
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal bIsFKey As Boolean, ByVal strPrefix As String, ByVal strSuffix As String)
            sColumnName = sColName
            sColumnValue = sColValue
            bFKey = bIsFKey
            sPrefix = strPrefix
            sSuffix = strSuffix
        End Sub


        ''This overloaded method used for noneFkey purpose only
        Public Sub New(ByVal sColName As String, ByVal sColValue As String)
            sColumnName = sColName
            sColumnValue = sColValue
        End Sub

        ''This overloaded method used for storing userdata against row value
        Public Sub New(ByVal sColName As String, ByVal sColValue As String, ByVal sUserData As String)
            sColumnName = sColName
            sColumnValue = sColValue
            sColumnUserData = sUserData
        End Sub

#Region "Voucher generation function"
        ''' <summary>
        ''' Empties ColumnValue and stores the voucher ID, date, date format string and date range;
        ''' other fields keep their defaults, so FKey and GenerateID read False.
        ''' </summary>
        Public Sub New(ByVal sColName As String, ByVal bGenerateVchNumber As Boolean, ByVal iVchID As Integer, ByVal dtVchDate As String, ByVal strVchYMD As String, ByVal dtStartDt As String, ByVal dtEndDt As String)
            sColumnName = sColName
            sColumnValue = ""
            bGenVchNumber = bGenerateVchNumber
            iVoucherID = iVchID
            dtVoucherDate = dtVchDate
            strYMD = strVchYMD
            dtStartDate = dtStartDt
            dtEndDate = dtEndDt
        End Sub
#End Region

        ''New Overloaded method for GENERATING[generate] ID[masterID]
        Public Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal bGenID As Boolean, ByVal iNumberBase As Integer)
            ' Only this overload can make GenerateID True; the value stays String.Empty.
            sColumnName = sColName
            bGenerateID = bGenID
            iNoOfChar = iNoOfCharacter
            iBase = iNumberBase
        End Sub

        ''New Overloaded method for GENERATING[generate] ID[masterID]
        Public Sub New(ByVal sColName As String, ByVal iNoOfCharacter As Integer, ByVal iNumberBase As Integer)
            ' Sets the character count and base but leaves GenerateID False, for example
            ' New("Code", 4, 16) gives NoOfChar 4, Base 16, GenerateID False.
            sColumnName = sColName
            sColumnValue = ""
            iNoOfChar = iNoOfCharacter
            iBase = iNumberBase
        End Sub

#Region "Properties"
        Public ReadOnly Property ColumnName() As String
            Get
                Return sColumnName
            End Get
        End Property

        Public ReadOnly Property ColumnValue() As String
            Get
                Return sColumnValue
            End Get
        End Property

        Public ReadOnly Property ColumnUserData() As String
            Get
                Return sColumnUserData
            End Get
        End Property


        Public ReadOnly Property FKey() As Boolean
            Get
                Return bFKey
            End Get
        End Property

        Public ReadOnly Property GenerateVchNumber() As Boolean
            Get
                Return bGenVchNumber
            End Get
        End Property
        Public ReadOnly Property VoucherYMD() As String
            Get
                Return strYMD
            End Get
        End Property

        Public ReadOnly Property GenerateID() As Boolean
            Get
                Return bGenerateID
            End Get
        End Property

        Public ReadOnly Property VoucherID() As Integer
            Get
                Return iVoucherID
            End Get
        End Property

        ''' <summary>
        ''' Nothing unless the voucher overload set it, the same as StartDate and EndDate.
        ''' </summary>
        Public ReadOnly Property VoucherDate() As String
            Get
                Return dtVoucherDate
            End Get
        End Property
        Public ReadOnly Property StartDate() As String
            Get
                Return dtStartDate
            End Get
        End Property
        Public ReadOnly Property EndDate() As String
            Get
                Return dtEndDate
            End Get
        End Property
        ''' <summary>
        ''' Stays 0 for objects built without one of the ID overloads.
        ''' </summary>
        Public ReadOnly Property NoOfChar() As Integer
            Get
                Return iNoOfChar
            End Get
        End Property

        Public ReadOnly Property Base() As Integer
            Get
                Return iBase
            End Get
        End Property

        Public ReadOnly Property Prefix() As String
            Get
                Return sPrefix
            End Get
        End Property

        Public ReadOnly Property Suffix() As String
            Get
                Return sSuffix
            End Get
        End Property
        ''' <summary>
        ''' Reports the flag passed to the list overload, and False for every other overload.
        ''' </summary>
        Public ReadOnly Property IsList() As Boolean
            Get
                Return bIsList
            End Get
        End Property

        ''' <summary>
        ''' Returns the list reference given to the constructor, or Nothing when a different
        ''' overload built the object.
        ''' </summary>
        Public ReadOnly Property List() As IList(Of ColumnNameValue)
            Get
                Return TList
            End Get
        End Property

#End Region

    End Class
End Namespace
