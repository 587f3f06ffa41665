Imports DALTENOR.Web.Framework
Imports DALTENOR.Web.DAL

''' <summary>
''' Carries one congestion record as plain fields behind properties, with no validation and no
''' derived values. It inherits BaseDTO.
''' </summary>
Public Class Congest_Mngt_DTO
    Inherits BaseDTO

    Private _id As Integer
    Private _fid As Integer
    Private _old_fid As Integer
    ''' <summary>
    ''' Both fields on this line are Strings.
    ''' </summary>
    Private _highway_code, _highway_id As String
    ''' <summary>
    ''' Nothing here checks that the from value is not greater than _to_km.
    ''' </summary>
    Private _from_km As Decimal
    Private _to_km As Decimal
    Private _highway_direction_code As String
    Private _congestion_level_code As String
    ''' <summary>
    ''' DateTime fields are value types, so one never set reads as DateTime.MinValue rather than
    ''' Nothing. Callers cannot tell an unset field from that value.
    ''' </summary>
    Private _event_datetime As DateTime
    Private _expiry_datetime As DateTime
    Private _event_duration As Decimal
    ''' <summary>
    ''' Stored as a Decimal rather than a Boolean, so any numeric value is kept as given.
    ''' </summary>
    Private _archive_flag As Decimal
    Private _reporting_desc As String
    Private _street_name As String
    ''' <summary>
    ''' This field is a String while pDuration exposes an Integer.
    ''' </summary>
    Private _duration As String
    Private _user_created As String
    Private _user_modified As String
    Private _create_datetime As DateTime
    Private _modified_datetime As DateTime
    Private _from_location As String
    Private _to_location As String

    ''' <summary>
    ''' Leaves every field at its default: 0 for numbers, Nothing for strings and DateTime.MinValue
    ''' for dates.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Public Property FID() As Integer
        Get
            Return _fid
        End Get
        Set(ByVal value As Integer)
            _fid = value
        End Set
    End Property

    Public Property OLD_FID() As Integer
        Get
            Return _old_fid
        End Get
        Set(ByVal value As Integer)
            _old_fid = value
        End Set
    End Property

    Public Property pHighway_Code() As String
        Get
            Return _highway_code
        End Get
        Set(ByVal value As String)
            _highway_code = value
        End Set
    End Property

    Public Property pHighway_ID() As String
        Get
            Return _highway_id
        End Get
        Set(ByVal value As String)
            _highway_id = value
        End Set
    End Property
    Public Property pStreetName() As String
        Get
            Return _street_name
        End Get
        Set(ByVal value As String)
            _street_name = value
        End Set
    End Property

    Public Property pFrom_Km() As Decimal
        Get
            Return _from_km
        End Get
        Set(ByVal value As Decimal)
            _from_km = value
        End Set
    End Property

    Public Property pTo_Km() As Decimal
        Get
            Return _to_km
        End Get
        Set(ByVal value As Decimal)
            _to_km = value
        End Set
    End Property

    Public Property pFrom_Location() As String
        Get
            Return _from_location
        End Get
        Set(ByVal value As String)
            _from_location = value
        End Set
    End Property

    Public Property pTo_Location() As String
        Get
            Return _to_location
        End Get
        Set(ByVal value As String)
            _to_location = value
        End Set
    End Property

    Public Property pHighway_Direction_Code() As String
        Get
            Return _highway_direction_code
        End Get
        Set(ByVal value As String)
            _highway_direction_code = value
        End Set
    End Property

    Public Property pCongestion_Level_Code() As String
        Get
            Return _congestion_level_code
        End Get
        Set(ByVal value As String)
            _congestion_level_code = value
        End Set
    End Property

    Public Property pEvent_Datetime() As DateTime
        Get
            Return _event_datetime
        End Get
        Set(ByVal value As DateTime)
            _event_datetime = value
        End Set
    End Property

    Public Property pExpiry_Datetime() As DateTime
        Get
            Return _expiry_datetime
        End Get
        Set(ByVal value As DateTime)
            _expiry_datetime = value
        End Set
    End Property

    Public Property pEvent_Duration() As Decimal
        Get
            Return _event_duration
        End Get
        Set(ByVal value As Decimal)
            _event_duration = value
        End Set
    End Property

    Public Property pArchive_Flag() As Decimal
        Get
            Return _archive_flag
        End Get
        Set(ByVal value As Decimal)
            _archive_flag = value
        End Set
    End Property

    Public Property pReporting_Desc() As String
        Get
            Return _reporting_desc
        End Get
        Set(ByVal value As String)
            _reporting_desc = value
        End Set
    End Property

    ''' <summary>
    ''' Each get and set converts implicitly between the String field and Integer. Setting 15 stores
    ''' "15". Reading a field that was never set converts Nothing to 0, and a non-numeric string set
    ''' elsewhere would throw on read.
    ''' </summary>
    Public Property pDuration() As Integer
        Get
            Return _duration
        End Get
        Set(ByVal value As Integer)
            _duration = value
        End Set
    End Property

    ''' <summary>
    ''' The four audit properties are never filled by this class. Whoever builds the record must set
    ''' them.
    ''' </summary>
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

End Class
