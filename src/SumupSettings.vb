Imports IntraSell_DLL

''' <summary>
''' Holds the keys passed to ClassSettings.Read, and the literal "SUMUP.MANDANT" read elsewhere
''' matches SUMUP_MANDANT.
''' </summary>
Public Class SumupSettings
    Public Shared SUMUP_MANDANT As String = "SUMUP.MANDANT"
    Public Shared SUMUP_SDK_INTEGRATION As String = "SUMUP.SDK_INTEGRATION" 'SDK = JAVA-APP 
    Public Shared SUMUP_SOLO_INTEGRATION As String = "SUMUP.SOLO_INTEGRATION" 'solo = normales Kartenlesegerät
    Public Shared SUMUP_MERCHANT_ID As String = "SUMUP.MERCHANT_ID"
    Public Shared SUMUP_API_SKEY As String = "SUMUP.API_SKEY"
    ''' <summary>
    ''' Read by checkout and delete, while GetSumupSoloReaderId finds an id but does not store it
    ''' here.
    ''' </summary>
    Public Shared SUMUP_SOLO_READER_ID As String = "SUMUP.SOLO_READER_ID"
    Public Shared SUMUP_SOLO_PAIR_CODE As String = "SUMUP.SOLO_PAIR_CODE"

End Class
