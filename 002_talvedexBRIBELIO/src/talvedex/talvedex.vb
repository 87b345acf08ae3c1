' Sets up shared library state: debug mode, company name, settings, the server and gateway
' addresses, and a named array created with 300. It then saves one transaction and keeps the
' process alive by sleeping in an endless loop.
Imports talvedex.BRIBELIO
Namespace Global.talvedex
Module TalveDex
    Sub Main()
        NETLIB.NETCLASS.Toolkit._DEBUG.VAR_SWITCH_MODE(True, False, "")
        NETLIB.NETCLASS.NETSET.COMPANY_NAME = "NETLIB SANDBOX"

        NETLIB.NETCLASS.NETSET.VAR_LOAD_SETTINGS(My.Application.Info, Nothing, System.Drawing.Icon.ExtractAssociatedIcon(System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName))

        ' The server URL is stored encrypted under the CLIENT_ADDRESS config key and is
        ' AES-decrypted before use.
        NETLIB.NETCLASS.NETSET.SERVER_URL = NETLIB.NETCLASS.NETRC.RecordCrypto.REF_AES_DECRYPT(NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_ADDRESS"), "#default_key", True)
        NETLIB.NETCLASS.NETSET.SERVER_URL_SUBS(0) = NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("SETTINGS_SMS_GATEWAY_IP")
        NETLIB.NETCLASS.NETSET.MAP_ARRAY = New NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY("Settings", 300)
        BRIBELIO.NETCUS.HttpSync._ETRANS.CUS_TRANSACTION_SAVE(Nothing)
        Do
            ' The loop has no exit, so the process runs until it is terminated.
            NETLIB.NETCLASS.NETRC.AppConfig.REF_SLEEP(32L)
        Loop
    End Sub

End Module
End Namespace
