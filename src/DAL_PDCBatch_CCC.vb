' Eight remotable data-access classes share one identical shape: each holds the same set of
' private working fields, a ScrXmlSchema string property, and an FnInitComp method. FnInitComp
' reads a connection string and a database-type value from the configuration object, then rebuilds
' the data-access object with that type. No method here opens a connection or runs a query; the
' classes only prepare state. P_CnStr and P_strType stay Nothing until FnInitComp runs, and each
' instance keeps its own copy of that state.
Imports System.Data.SqlClient
Imports WELNONOFRW
Imports System.String
Imports System
Imports System.Data.SqlDbType
Imports System.Type
Imports System.Math
Imports System.Object
Imports System.Convert

''' <summary>
''' Inheriting MarshalByRefObject lets an instance be used across application-domain or remoting
''' boundaries by reference rather than being copied, so its fields stay with the object on the side
''' that created it.
''' </summary>
Public Class DAL_PDCBatch_CCC : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    ''' <summary>
    ''' Holds the database type as text straight from configuration; FnInitComp converts it with
    ''' CInt, so "1" becomes 1 while non-numeric text makes the conversion throw.
    ''' </summary>
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    ''' <summary>
    ''' An upper bound of 2 gives three slots, indices 0 to 2, each starting as Nothing.
    ''' </summary>
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    ''' <summary>
    ''' Created with no connection string, and P_CnStr is not applied to it anywhere in this class.
    ''' </summary>
    Private cnSQL As New SqlConnection
    ''' <summary>
    ''' Declared with no size, so the array itself is Nothing until it is sized with ReDim or
    ''' assigned.
    ''' </summary>
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Built when the object is constructed, then replaced by a fresh instance each time FnInitComp
    ''' runs.
    ''' </summary>
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    ''' <summary>
    ''' Plain pass-through over _ScrXmlSchema with no checks; the value is whatever the caller last
    ''' set, Nothing by default.
    ''' </summary>
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Declared with no As clause and no Return, so by VB rules it returns Object and the result is
    ''' Nothing; its effect lies only in the fields it updates. Each call reads configuration again
    ''' and builds a new DataAccess, so repeated calls are allowed and the last one wins.
    ''' </summary>
    Public Function FnInitComp()
        Try
            ' The connection string is read first and kept only in P_CnStr; it is not handed to
            ' objdb here.
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            ' The new DataAccess replaces the one made by the field initializer, discarding any
            ' settings that object held.
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' The type has to be set after the new object is built, or it would land on the
            ' discarded instance. For example, "2" sets propDBType to 2, "2.5" becomes 2 under
            ' CInt's round-half-to-even rule, and "SQL" throws InvalidCastException.
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its stack trace intact. If GetDBType
            ' fails, P_CnStr has already been updated while P_strType and objdb keep their old
            ' values.
            Throw
        Finally
        End Try
    End Function


End Class

''' <summary>
''' Same members and behaviour as DAL_PDCBatch_CCC; calling FnInitComp on one instance does not
''' prepare any other instance or class.
''' </summary>
Public Class DAL_PDCCancel : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    ''' <summary>
    ''' Not assigned anywhere in this class, so it stays Nothing.
    ''' </summary>
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    ''' <summary>
    ''' This object, like objXMLMsg and objTheDll, is constructed with every instance even though
    ''' FnInitComp touches only objBConfg and objdb.
    ''' </summary>
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Runs the same four steps in the same order as the other FnInitComp methods: read the
    ''' connection string, read the type, build a new DataAccess, then assign the type.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' CInt accepts surrounding spaces in numeric text, so " 1 " still gives 1.
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function


End Class

''' <summary>
''' Another copy of the same shape, with independent fields per instance.
''' </summary>
Public Class DAL_PDCCancel_CCC : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    ''' <summary>
    ''' DS starts as an empty DataSet with no tables, so indexing Tables(0) on it fails until a
    ''' table is added.
    ''' </summary>
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Because it returns Nothing, a caller can only tell success from failure by whether an
    ''' exception arrives.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            ' Any failure in reading configuration or converting the type propagates unchanged to
            ' the caller.
            Throw
        Finally
        End Try
    End Function
End Class

''' <summary>
''' Same members and initialization path as the classes above.
''' </summary>
Public Class DAL_PDCScreen : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    ''' <summary>
    ''' Same three-slot shape as StrRet, but a separate array, so writing to one does not affect the
    ''' other.
    ''' </summary>
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Every call constructs a new DataAccess, so any state held by the previous objdb does not
    ''' carry over.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function


End Class

''' <summary>
''' Same shape again; nothing is shared between this class and DAL_PDCScreen.
''' </summary>
Public Class DAL_PDCScreen_CCC : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    ''' <summary>
    ''' Declared but not created, unlike DS, so it is Nothing until assigned.
    ''' </summary>
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Must run before objdb carries the configured type; until then it carries whatever its
    ''' constructor set.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function


End Class

''' <summary>
''' Same structure as the other classes in this file.
''' </summary>
Public Class DAL_PDCScreen_EMP : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    ''' <summary>
    ''' Integer fields such as p_Result, intResult and intRet start at 0.
    ''' </summary>
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Configuration is read on each call rather than cached between calls.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
End Class

''' <summary>
''' Same structure as the other classes in this file.
''' </summary>
Public Class DAL_PDCScreen_NEW : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            ' A configured type outside the Integer range makes CInt throw OverflowException.
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            Throw
        Finally
        End Try
    End Function
End Class

''' <summary>
''' Last copy of the shared shape, with the same fields and the same initialization method.
''' </summary>
Public Class DAL_PREMETCALC : Inherits MarshalByRefObject

    '''' Variables used for DB Connection and other purposes
    Private P_CnStr As String
    Private P_strType As String
    Private p_Result As Integer
    Private dataread As SqlDataReader
    Private intResult As Integer
    Private StrRet(2) As String
    Private StrLclRet(2) As String
    Private intRet As Integer
    Private DSObj As DataSet
    Private colParam As Collection
    Private colparamName As Collection
    Private cnSQL As New SqlConnection
    Private Coln() As Collection
    Private DS As New DataSet

    '''' Object Initiallization
    Private objBConfg As New FRW.CBS_Config.CBS_Config
    Private objXMLMsg As New FRW.TTXMLMessage.clsXMLMessage
    Private objTheDll As New FRW.TTDeveloper.StrManip
    ''' <summary>
    ''' Like every class here, this initializer object is discarded at the first FnInitComp call.
    ''' </summary>
    Private objdb As New TTDataAccess.FRW.TTDataAccess.DataAccess
    Private objTxn As New TTDataAccess.FRW.TTDataAccess.DAComCon
    Private objbr As New BRValidation.ClsBRValidation

    '''*****************************
    Private _ScrXmlSchema As String
    Public Property ScrXmlSchema() As String
        Get
            Return _ScrXmlSchema
        End Get
        Set(ByVal Value As String)
            _ScrXmlSchema = Value
        End Set
    End Property

    Private strerrmsg As String
    Private strmsgparam1 As String
    Private strmsgparam2 As String
    Private strerrmsg1 As String

    ''' <summary>
    ''' Fields are assigned one at a time, so a failure midway leaves the instance partly updated.
    ''' </summary>
    Public Function FnInitComp()
        Try
            P_CnStr = objBConfg.GetCnStr
            P_strType = objBConfg.GetDBType
            objdb = New TTDataAccess.FRW.TTDataAccess.DataAccess
            objdb.propDBType = CInt(P_strType)
        Catch ex As Exception
            ' The Finally blocks in these methods are empty, so no cleanup runs on either path.
            Throw
        Finally
        End Try
    End Function
End Class
