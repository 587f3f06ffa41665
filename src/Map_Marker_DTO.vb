''' <summary>
''' Holds the data of one map marker behind public get/set properties and inherits from BaseDTO.
''' Every property reads or writes its own private field without validation. ID is the one
''' exception: it converts between an Integer and its String field. Timestamp-style values come in
''' two forms: some are kept as raw strings, while the create and modify stamps are typed as
''' DateTime.
''' </summary>
Public Class Map_Marker_DTO
    Inherits daltenor.Web.Framework.BaseDTO
    ''' <summary>
    ''' Backing store for ID, held as text. The ID property converts it in both directions, so only
    ''' integer-shaped text round-trips.
    ''' </summary>
    Private strId As String

    Private strDescription As String

    Private strLocation_X As String

    Private strLocation_Y As String

    Private strImage_File As String

    Private strImage_Size As String

    Private strHighway_Code As String
    ''' <summary>
    ''' Read and written only through pHigwhayDirection. It is stored separately from HIGHWAY_CODE,
    ''' so setting one leaves the other unchanged.
    ''' </summary>
    Private strHighway_Code_Direction As String
    Public Property pHigwhayDirection() As String
        Get
            Return strHighway_Code_Direction
        End Get
        Set(ByVal value As String)
            strHighway_Code_Direction = value
        End Set
    End Property


    ''' <summary>
    ''' Date and time values in this field and in dExpiry_Date and dCompleted_Date are kept as
    ''' strings exactly as assigned. No parsing or format check happens here, so callers must agree
    ''' on the text format.
    ''' </summary>
    Private dEvent_Timestamp As String
    ''' <summary>
    ''' Decimal duration exposed through pDuration. It is independent of the Integer _Duration
    ''' behind Duration, so assigning one never updates the other.
    ''' </summary>
    Private _dDuration As Decimal
    Public Property pDuration() As Decimal
        Get
            Return _dDuration
        End Get
        Set(ByVal value As Decimal)
            _dDuration = value
        End Set
    End Property
    Private dExpiry_Date As String

    Private strUser_Code As String

    Private dCompleted_Date As String

    Private strMarker_Category As String

    Private strMarker_Icon As String

    Private strShow_Status As String

    Private _user_created As String
    Private _user_modified As String
    ''' <summary>
    ''' The DateTime fields are value types. Until they are set they hold DateTime.MinValue rather
    ''' than Nothing, so callers cannot tell an unset stamp from a null one.
    ''' </summary>
    Private _create_datetime As DateTime
    Private _modified_datetime As DateTime
    ''' <summary>
    ''' Integer fields start at 0 when never assigned. A zero FID cannot be told apart from an unset
    ''' one.
    ''' </summary>
    Private _fid As Integer
    Public Property FID() As Integer
        Get
            Return _fid
        End Get
        Set(ByVal value As Integer)
            _fid = value
        End Set
    End Property
    ''' <summary>
    ''' pFrom_Km and pTo_Km are stored independently. Nothing here requires the from value to be
    ''' less than or equal to the to value.
    ''' </summary>
    Private _from_km As Decimal
    Public Property pFrom_Km() As Decimal
        Get
            Return _from_km
        End Get
        Set(ByVal value As Decimal)
            _from_km = value
        End Set
    End Property
    Private _to_km As Decimal
    Public Property pTo_Km() As Decimal
        Get
            Return _to_km
        End Get
        Set(ByVal value As Decimal)
            _to_km = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes strId as an Integer.
    ''' </summary>
    Public Property ID() As Integer
        Get
            ' CInt parses the stored text. For example, after ID = 42 the field holds "42" and
            ' this returns 42. If strId was filled some other way with non-numeric text, this
            ' getter throws InvalidCastException.
            Return CInt(strId)
        End Get
        Set(ByVal value As Integer)
            ' CStr turns the integer into its decimal text. For example, -7 becomes "-7", which
            ' parses back unchanged.
            strId = CStr(value)
        End Set
    End Property

    Public Property DESCRIPTION() As String
        Get
            Return strDescription
        End Get
        Set(ByVal value As String)
            strDescription = value
        End Set
    End Property

    Public Property LOCATION_X() As String
        Get
            Return strLocation_X
        End Get
        Set(ByVal value As String)
            strLocation_X = value
        End Set
    End Property

    Public Property LOCATION_Y() As String
        Get
            Return strLocation_Y
        End Get
        Set(ByVal value As String)
            strLocation_Y = value
        End Set
    End Property

    Public Property IMAGE_FILE() As String
        Get
            Return strImage_File
        End Get
        Set(ByVal value As String)
            strImage_File = value
        End Set
    End Property

    Public Property IMAGE_SIZE() As String
        Get
            Return strImage_Size
        End Get
        Set(ByVal value As String)
            strImage_Size = value
        End Set
    End Property

    Public Property HIGHWAY_CODE() As String
        Get
            Return strHighway_Code
        End Get
        Set(ByVal value As String)
            strHighway_Code = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the string unchanged. Comparing or sorting these values works on text, not on time
    ''' order, unless the stored format happens to sort correctly.
    ''' </summary>
    Public Property EVENT_TIMESTAMP() As String
        Get
            Return dEvent_Timestamp
        End Get
        Set(ByVal value As String)
            dEvent_Timestamp = value
        End Set
    End Property

    Public Property EXPIRY_DATE() As String
        Get
            Return dExpiry_Date
        End Get
        Set(ByVal value As String)
            dExpiry_Date = value
        End Set
    End Property

    Public Property USER_CODE() As String
        Get
            Return strUser_Code
        End Get
        Set(ByVal value As String)
            strUser_Code = value
        End Set
    End Property

    Public Property COMPLETED_DATE() As String
        Get
            Return dCompleted_Date
        End Get
        Set(ByVal value As String)
            dCompleted_Date = value
        End Set
    End Property

    Public Property MARKER_CATEGORY() As String
        Get
            Return strMarker_Category
        End Get
        Set(ByVal value As String)
            strMarker_Category = value
        End Set
    End Property

    Public Property MARKER_ICON() As String
        Get
            Return strMarker_Icon
        End Get
        Set(ByVal value As String)
            strMarker_Icon = value
        End Set
    End Property

    Public Property SHOW_STATUS() As String
        Get
            Return strShow_Status
        End Get
        Set(ByVal value As String)
            strShow_Status = value
        End Set
    End Property

    Public Property user_created() As String
        Get
            Return _user_created
        End Get
        Set(ByVal value As String)
            _user_created = value
        End Set
    End Property

    Public Property user_modified() As String
        Get
            Return _user_modified
        End Get
        Set(ByVal value As String)
            _user_modified = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored value as is. Nothing in this class fills it in automatically.
    ''' </summary>
    Public Property create_datetime() As DateTime
        Get
            Return _create_datetime
        End Get
        Set(ByVal value As DateTime)
            _create_datetime = value
        End Set
    End Property

    Public Property modified_datetime() As DateTime
        Get
            Return _modified_datetime
        End Get
        Set(ByVal value As DateTime)
            _modified_datetime = value
        End Set
    End Property
    ''' <summary>
    ''' Integer counterpart of _dDuration. A value assigned to Duration is not visible through
    ''' pDuration.
    ''' </summary>
    Private _Duration As Integer
    Public Property Duration() As Integer
        Get
            Return _Duration
        End Get
        Set(ByVal value As Integer)
            _Duration = value
        End Set
    End Property
End Class
