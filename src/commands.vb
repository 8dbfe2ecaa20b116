''' <summary>
''' Defines the command codes for talking to the device: handshake and flash programming codes,
''' realtime reads, configuration save, read and write, read and write pairs for each stage and for
''' extra data, and reads of the data acquisition directory and pages.
''' </summary>
Module commands
    Public Const INPUT_COMMAND_HELLO = &H68
    Public Const INPUT_COMMAND_ERASE_BOOT_SECTOR = &H42
    Public Const INPUT_COMMAND_OK = &H5A
    Public Const INPUT_COMMAND_SYNC_1 = &H50
    Public Const INPUT_COMMAND_SYNC_2 = &H45
    Public Const INPUT_COMMAND_ERASE_FLASH = &H65
    Public Const INPUT_COMMAND_WRITE_FLASH_SETUP = &H77
    Public Const INPUT_COMMAND_WRITE_FLASH = &H57
    Public Const INPUT_COMMAND_REBOOT = &H52

    Public Const INPUT_COMMAND_READ_REALTIME = &HA

    Public Const INPUT_COMMAND_SAVE_DATA = &HB
    Public Const INPUT_COMMAND_READ_CONFIG = &HD
    Public Const INPUT_COMMAND_WRITE_CONFIG = &HE

    ''' <summary>
    ''' Each stage's write code is one above its read code, e.g. stage 2 reads with &amp;H16 and
    ''' writes with &amp;H17.
    ''' </summary>
    Public Const INPUT_COMMAND_READ_STAGE_1 = &H14
    Public Const INPUT_COMMAND_WRITE_STAGE_1 = &H15
    Public Const INPUT_COMMAND_READ_STAGE_2 = &H16
    Public Const INPUT_COMMAND_WRITE_STAGE_2 = &H17
    Public Const INPUT_COMMAND_READ_STAGE_3 = &H18
    Public Const INPUT_COMMAND_WRITE_STAGE_3 = &H19

    Public Const INPUT_COMMAND_READ_EXTRA = &H1A
    Public Const INPUT_COMMAND_WRITE_EXTRA = &H1B

    ''' <summary>
    ''' Written in decimal, so 40 and 41 are &amp;H28 and &amp;H29.
    ''' </summary>
    Public Const INPUT_COMMAND_READ_DATA_ACQ_DIRECTORY = 40
    Public Const INPUT_COMMAND_READ_DATA_ACQ_PAGE = 41

    'for v1.8
    Public INPUT_COMMAND_RESET_OVER_CURRENT = 30
    ''' <summary>
    ''' This line and the one above it declare public variables rather than constants, so their
    ''' values can change at run time.
    ''' </summary>
    Public INPUT_COMMAND_DIAGNOSTIC_MODE = 31
End Module
