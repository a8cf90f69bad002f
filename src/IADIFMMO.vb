' Groups a partner, an order reference and an overwrite flag with an ordered list of IADIFMMOMo
' entries, each holding one item's text and its attributes. Every string setter in both classes
' encodes its input with EncodeStringToWeb, except the overwrite flag, which is kept verbatim.
' Entries are built separately and appended with AddMo.
Imports System.Collections.Generic

Public Class IADIFMMO
    Private m_PARTNER As String
    Private m_ORDERNO As String
    Private m_att_OVERWRITE_MMO_MODUS As String

    ''' <summary>
    ''' Initialized with the object and only appended to, through AddMo or through the list that
    ''' colIADIFMMOMo returns.
    ''' </summary>
    Private m_colIADIFMMOMo As New List(Of IADIFMMOMo)


    Public Property PARTNER() As String
        Get
            Return m_PARTNER
        End Get
        Set(ByVal Value As String)
            m_PARTNER = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property ORDERNO() As String
        Get
            Return m_ORDERNO
        End Get
        Set(ByVal Value As String)
            m_ORDERNO = EncodeStringToWeb(Value)
        End Set
    End Property

    ''' <summary>
    ''' Differs from att_OVERWRITE_MMO__MODUS on IADIFMCObject, which does encode its value.
    ''' </summary>
    Public Property att_OVERWRITE_MMO_MODUS() As String
        Get
            Return m_att_OVERWRITE_MMO_MODUS
        End Get
        Set(ByVal Value As String)
            m_att_OVERWRITE_MMO_MODUS = Value  'This value can not be HTML-enconde, because the server waits for 2 different values... UPDATE or INSERT.
        End Set
    End Property


    Public ReadOnly Property colIADIFMMOMo() As List(Of IADIFMMOMo)
        Get
            Return m_colIADIFMMOMo
        End Get
    End Property

    ''' <summary>
    ''' Stores the reference without copying or checking it, so later changes to that IADIFMMOMo
    ''' show up in the list, and Nothing is accepted as an entry.
    ''' </summary>
    Public Sub AddMo(ByVal p_objIADIFMMOMo As IADIFMMOMo)
        m_colIADIFMMOMo.Add(p_objIADIFMMOMo)
    End Sub

End Class

''' <summary>
''' One list entry; every setter here, flags included, encodes its value, unlike the parent's
''' overwrite flag.
''' </summary>
Public Class IADIFMMOMo
    Private m_MO As String
    Private m_att_MO_REF As String
    Private m_att_MO_PRIORITY As String
    Private m_att_MO_VERSIONID As String
    Private m_att_MO_MMO_TYPE As String
    Private m_att_MO_REMOVE As String

    Public Property MO() As String
        Get
            Return m_MO
        End Get
        Set(ByVal Value As String)
            m_MO = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MO_REF() As String
        Get
            Return m_att_MO_REF
        End Get
        Set(ByVal Value As String)
            m_att_MO_REF = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MO_PRIORITY() As String
        Get
            Return m_att_MO_PRIORITY
        End Get
        Set(ByVal Value As String)
            m_att_MO_PRIORITY = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MO_VERSIONID() As String
        Get
            Return m_att_MO_VERSIONID
        End Get
        Set(ByVal Value As String)
            m_att_MO_VERSIONID = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MO_MMO_TYPE() As String
        Get
            Return m_att_MO_MMO_TYPE
        End Get
        Set(ByVal Value As String)
            m_att_MO_MMO_TYPE = EncodeStringToWeb(Value)
        End Set
    End Property

    Public Property att_MO_REMOVE() As String
        Get
            Return m_att_MO_REMOVE
        End Get
        Set(ByVal Value As String)
            m_att_MO_REMOVE = EncodeStringToWeb(Value)
        End Set
    End Property


End Class
