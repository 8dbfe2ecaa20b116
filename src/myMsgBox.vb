''' <summary>
''' Kinds of message box and the yes or no answers.
''' </summary>
Public Enum myMsgBoxType
    YesNo = 1
    Ok = 2
    Critical = 3
End Enum
Public Enum myMsgBoxAnswer
    Yes = 1
    No = 2
End Enum
