Option Explicit On
Imports System

''' <summary>
''' Module fields are shared by every request in the application, and the configuration-backed ones
''' are read once, becoming Nothing when a key is absent.
''' </summary>
Public Module Constans
    Public Counter As Integer
    Public Skin As String = "Skin1"
    Public DarkColor As String = System.Configuration.ConfigurationManager.AppSettings("DarkColor")
    Public LightColor As String = System.Configuration.ConfigurationManager.AppSettings("LightColor")
    Public FirstDomain As String = System.Configuration.ConfigurationManager.AppSettings("FirstDomain")
    Public cDomain As String = System.Configuration.ConfigurationManager.AppSettings("cDomain")
    ''' <summary>
    ''' Appended to every link built in NavString and selvadorAttributeList.
    ''' </summary>
    Public Ext As String = System.Configuration.ConfigurationManager.AppSettings("PageExtension")
    ''' <summary>
    ''' Prefixes the Amazon reviews path, so while it is empty that path resolves against the
    ''' process working directory.
    ''' </summary>
    Public LocalPath As String = ""
    Public CurrentCulture As String = "us"
End Module
