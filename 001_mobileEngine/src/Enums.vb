''' <summary>
''' Numbers sent to the device in the cmd element of getDeviceUpdate's messages, and the
''' mb_Reports.reportCategory values of the report lists sent with a response.
''' </summary>
Public Module Enums
    Public Enum APP_Commands
        canceltask = mobile.Command.CancelResponse
        taskResponse = mobile.Command.Break
        panic = mobile.Command.CancelPanic
        run_Update = mobile.Command.Update
        locate = mobile.Command.ResponseFindU
    End Enum

    Public Enum ReportOptionType
        select_Main_Report = 1
        select_Secondary_Report = 2
        select_Panic_Report = 3
    End Enum
End Module
