Option Explicit On
Option Strict On

Imports Spotlight.Enums

Namespace ClientServices
''' <summary>
''' Members are shared across the process: m_lngDefinedErrorNo is one writable value for every
''' caller, unlike the constants.
''' </summary>
Public Module Constants
    'Purpose : 	Holds run-time constants

    'Functional Overview :  A Module containing all constants used within the
    '                       Formula - i.e. constants required for pre-run-time
    '                       dimensioning (e.g. array sizing) are located in the
    '                       Global Constants module.

    Private Const THIS_MODULE As String = "Formula"

    '************************************
    'ISODate
    '************************************
    Public Const ISODate As String = "yyyy-MM-dd HH:mm:ss"
    Public Const NullString As String = ""

    '******************************************
    'PUBLIC COMPLIANCE RECORD TYPE CONSTANTS
    '******************************************
    Public Const RECORDTYPE_COMPLIANCERECORD As Short = 15
    Public Const RECORDTYPE_ARCHIVEFNA As Short = 16
    '************************************
    'm_lngDefinedErrorNo
    '************************************
    Public m_lngDefinedErrorNo As Long

End Module
End Namespace
