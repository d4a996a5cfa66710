' Plain record with auto-properties, keyed by sValtozatId; unlike the other records here it has no
' GetKey or Retrieve of its own.
Option Explicit On

Imports System.ComponentModel.DataAnnotations
Public Class sclsSzolgValtozat
    Inherits sclsBase

    Public Sub New()
	End Sub

	<Key()>
	Public Property sValtozatId As String ' PK, Érték
	Public Property sNev As String
	Public Property sSzolg As String
	Public Property sAlapKSzolg As String
	Public Property bFpAdatrogz As Boolean ' ?Fp adatrögzítés?
	Public Property bGpAdatrogz As Boolean ' ?Gp adatrögzítés?
	Public Property bKezbAdatrogz As Boolean ' ?Kezb adatrögzítés?
	Public Property sValKSzolgok As String
	Public Property iSorrend As Integer

End Class
