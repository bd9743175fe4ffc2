Option Strict On
Option Explicit On

''' <summary>
''' Codes carry the module ID in the high 16 bits, so &amp;H2021000F And SKIO_STS_MODULE_MASK equals
''' SKIO_STS_MODULE. Success is 0 and so falls outside that module.
''' </summary>
Module SkCommIoErr

    '============================================================================================
    '	Define error code.
    '--------------------------------------------------------------------------------------------
    '---Module Mask
    Public Const SKIO_STS_MODULE_MASK As Integer = (&HFFFF0000)

    '---Module ID
    ' Com common module(0x2021xxxx)
    Public Const SKIO_STS_MODULE As Integer = &H20210000

    '---Status Codes(Com Module = 0x2021)
    ' 0x2021 - 0000
    Public Const SKIO_STS_SUCCESS As Integer = &H0

    ' 0x2021 - 0001
    Public Const SKIO_STS_EXECUTE_ERR As Integer = &H20210001

    ' 0x2021 - 0002
    Public Const SKIO_STS_NONE_DEVICE As Integer = &H20210002

    ' 0x2021 - 0003
    Public Const SKIO_STS_HANDLE_ERR As Integer = &H20210003

    ' 0x2021 - 0004
    Public Const SKIO_STS_PARAM_ERR As Integer = &H20210004

    ' 0x2021 - 0005
    Public Const SKIO_STS_MEM_ALLOC_ERR As Integer = &H20210005

    ' 0x2021 - 0006
    Public Const SKIO_STS_CREATE_EVENT_ERR As Integer = &H20210006

    '--- USB Device 
    ' 0x2021 - 000E
    Public Const SKIO_STS_USED_DEVICE As Integer = &H2021000E

    ' 0x2021 - 000F
    Public Const SKIO_STS_WAIT_TIMEOUT As Integer = &H2021000F


End Module
