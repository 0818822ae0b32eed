' Loads one row of serial port and PTT settings from comportsettings.xml in a given folder,
' exposes them as properties, and writes them back with Save. The constructor reads the whole
' DataSet and keeps it, and Save writes the fields into the first row of the first table before
' rewriting the file. Each field that cannot be read falls back to its own default.
Imports System.Xml
Public Class ComPortSettingsXML
    Private comPort_XMLPath As String
    ''' <summary>
    ''' Kept from the constructor so Save rewrites the same table, and any columns this class never
    ''' touches go back out as they were read.
    ''' </summary>
    Private comPort_ds As DataSet
    Private comPort_dr As DataRow
    Private m_comportName As String = ""
    Private m_comportNumber As String = ""
    Private m_RTSasPTT As Boolean = False
    Private m_DTRasPTT As Boolean = False
    Private m_TXDasPTT As Boolean = False
    Private m_FSKforRTTY As Boolean = False

#Region "Properties"
    Public Property ComPortName() As String
        Get
            Return m_comportName
        End Get
        Set(ByVal value As String)
            m_comportName = value
        End Set
    End Property
    Public Property ComPortNumber() As String
        Get
            Return m_comportNumber
        End Get
        Set(ByVal value As String)
            m_comportNumber = value
        End Set
    End Property
    Public Property RTSasPTT() As Boolean
        Get
            Return m_RTSasPTT
        End Get
        Set(ByVal value As Boolean)
            m_RTSasPTT = value
        End Set
    End Property
    Public Property DTRasPTT() As Boolean
        Get
            Return m_DTRasPTT
        End Get
        Set(ByVal value As Boolean)
            m_DTRasPTT = value
        End Set
    End Property
    Public Property TXDasPTT() As Boolean
        Get
            Return m_TXDasPTT
        End Get
        Set(ByVal value As Boolean)
            m_TXDasPTT = value
        End Set
    End Property
    Public Property FSKforRTTY() As Boolean
        Get
            Return m_FSKforRTTY
        End Get
        Set(ByVal value As Boolean)
            m_FSKforRTTY = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Each named column must already exist in the loaded table, or the assignment throws. Booleans
    ''' are stored as the strings "True" or "False".
    ''' </summary>
    Public Sub Save()
        comPort_ds.Tables(0).Rows(0)("comportName") = m_comportName
        comPort_ds.Tables(0).Rows(0)("comportNumber") = m_comportNumber
        comPort_ds.Tables(0).Rows(0)("RTSasPTT") = m_RTSasPTT.ToString
        comPort_ds.Tables(0).Rows(0)("DTRasPTT") = m_DTRasPTT.ToString
        comPort_ds.Tables(0).Rows(0)("TXDasPTT") = m_TXDasPTT.ToString
        comPort_ds.Tables(0).Rows(0)("FSKforRTTY") = m_FSKforRTTY.ToString
        ' WriteSchema embeds the table schema in the file, so a later ReadXml gets the same
        ' columns and types back.
        comPort_ds.WriteXml(comPort_XMLPath, XmlWriteMode.WriteSchema)
    End Sub
    Public Sub New(ByVal xmlpath As String)
        comPort_XMLPath = xmlpath & "\comportsettings.xml"
        comPort_ds = New DataSet
        ' A missing or unreadable file throws here and is not caught, so the object is never
        ' built.
        comPort_ds.ReadXml(comPort_XMLPath)
        'recordset1
        comPort_dr = comPort_ds.Tables(0).Rows(0)
        Try
            ' A missing column throws inside the Try, so each field falls back to its own default.
            m_comportName = comPort_dr("comportName").ToString
        Catch ex As Exception
            m_comportName = "None"
        End Try
        Try
            m_comportNumber = comPort_dr("comportNumber").ToString
        Catch ex As Exception
            m_comportNumber = "0"
        End Try

        Try
            ' Text such as "True" converts, but "yes" or an empty value throws and leaves the
            ' default True.
            m_RTSasPTT = CType(comPort_dr("RTSasPTT"), Boolean)
        Catch ex As Exception
            m_RTSasPTT = True
        End Try
        Try
            m_DTRasPTT = CType(comPort_dr("DTRasPTT"), Boolean)
        Catch ex As Exception
            m_DTRasPTT = True
        End Try
        Try
            m_TXDasPTT = CType(comPort_dr("TXDasPTT"), Boolean)
        Catch ex As Exception
            ' TXD and FSK default to False, while RTS and DTR default to True.
            m_TXDasPTT = False
        End Try
        Try
            m_FSKforRTTY = CType(comPort_dr("FSKforRTTY"), Boolean)
        Catch ex As Exception
            m_FSKforRTTY = False
        End Try

    End Sub
End Class
