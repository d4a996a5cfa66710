' Holds one record of plain values (an ID, two names, two flags, an order number and one more
' code) in fields behind read/write properties. The Set methods at the end write the same fields
' as the matching property setters, so either route can be used, and neither checks its input.
Imports Cimiratkitolto.Model

Namespace DralaTo
Public Class clsPostaiTermek
    Private msPTermekID As String

    Private msNev As String

    Private msRovidNev As String

    ''' <summary>
    ''' Public field as well as the backing store of bFpAdatrogz, so callers can change it directly
    ''' without going through the property; the same holds for mbGpAdatrogz below.
    ''' </summary>
    Public mbFpAdatrogz As Boolean

    Public mbGpAdatrogz As Boolean

    Private miSorrend As Short

    Private msSzolgCsop As String

    Public Overloads Property sPTermekId As String
        Get
            sPTermekId = msPTermekID
        End Get
        Set(ByVal value As String)
            msPTermekID = value
        End Set
    End Property

    Public Overloads Property sNev As String
        Get
            sNev = msNev
        End Get
        Set(ByVal value As String)
            msNev = value
        End Set
    End Property

    Public Overloads Property sRovidNev As String
        Get
            sRovidNev = msRovidNev
        End Get
        Set(ByVal value As String)
            msRovidNev = value
        End Set
    End Property

    Public Overloads Property bFpAdatrogz As Boolean
        Get
            bFpAdatrogz = mbFpAdatrogz
        End Get
        Set(ByVal value As Boolean)
            mbFpAdatrogz = value
        End Set
    End Property

    Public Overloads Property bGpAdatrogz As Boolean
        Get
            bGpAdatrogz = mbGpAdatrogz
        End Get
        Set(ByVal value As Boolean)
            mbGpAdatrogz = value
        End Set
    End Property

    Public Overloads Property iSorrend As Short
        Get
            iSorrend = miSorrend
        End Get
        Set(ByVal value As Short)
            miSorrend = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes msSzolgCsop, the same field that SetsSzolgId writes, so a value given to
    ''' either is returned here.
    ''' </summary>
    Public Overloads Property sSzolgId As String
        Get
            sSzolgId = msSzolgCsop
        End Get
        Set(ByVal value As String)
            msSzolgCsop = value
        End Set
    End Property

    '====================== end property

    Public Sub SetsPTermekId(ByVal strPTermekId As String)
        msPTermekID = strPTermekId
    End Sub

    Public Sub SetsNev(ByVal strNev As String)
        msNev = strNev
    End Sub

    Public Sub SetiSorrend(ByVal intSorrend As Short)
        miSorrend = intSorrend
    End Sub

    Public Sub SetsSzolgId(ByVal strSzolgCsop As String)
        msSzolgCsop = strSzolgCsop
    End Sub
End Class
End Namespace
