''' <summary>
''' Forwards configuration and stage writes to frmCom only while usbDriverLoadedFlag is True;
''' otherwise each returns False without attempting the write.
''' </summary>
Module com

    Function writeConfig() As Boolean
        If usbDriverLoadedFlag = True Then
            writeConfig = frmCom.writeConfig
        Else
            writeConfig = False
        End If
    End Function

    Function writeStage(ByVal index As Byte) As Boolean
        If usbDriverLoadedFlag = True Then
            writeStage = frmCom.writeStage(index)
        Else
            writeStage = False
        End If
    End Function

End Module
