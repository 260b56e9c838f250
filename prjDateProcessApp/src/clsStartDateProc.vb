' Adapts a date-processing form to a host object. initSet must run first: it sets one input port
' and one output port, their names, the icon and the help context, and reports them to the host
' through setIOInfo. getInputInfo and getOutputInfo copy the port names back out. loadObject
' creates and loads the form, so it must come before show and run.
Option Strict Off
Option Explicit On
Public Class clsStartDateProc
    Dim theForm As frmDateProc
    Dim m_iconImageName As String
    Dim m_helpContext As String

    Dim m_vmsObj As Object

    Public Sub New()
        MyBase.New()


    End Sub

    Public Sub initSet(ByVal vmsObj As Object)

        m_vmsObj = vmsObj
        m_iconImageName = "operate_date_processing.ico"

        '入出力に関する情報
        m_nInput = 1
        ReDim m_inputName(m_nInput)
        m_inputName(0) = "table"
        m_inputChangeable = False

        m_nOutput = 1
        ReDim m_outputName(m_nOutput)
        m_outputName(0) = "result"
        m_outputChangeable = False

        m_helpContext = "3202"

        m_paramFormCancelIsPushed = False

        ' With Option Strict Off, this call on an Object is bound at run time.
        m_vmsObj.setIOInfo(m_nInput, m_inputName, m_inputChangeable, m_nOutput, m_outputName, m_outputChangeable, m_iconImageName, m_helpContext)
    End Sub

    Public Function getOutputInfo(ByRef outputName() As String) As Integer

        ' ReDim takes an upper bound, so one output gives two slots and only index 0 is filled.
        ReDim outputName(m_nOutput)
        For i As Integer = 0 To m_nOutput - 1
            outputName(i) = m_outputName(i)
        Next i
        getOutputInfo = m_nOutput

    End Function

    Public Function getInputInfo(ByRef inputName() As String) As Integer

        ReDim inputName(m_nInput)
        For i As Integer = 0 To m_nInput - 1
            inputName(i) = m_inputName(i)
        Next i
        getInputInfo = m_nInput

    End Function

    Public Function loadObject(ByRef vmsObj As Object) As Boolean

        theForm = New frmDateProc()
        loadObject = theForm.loadObject(vmsObj)

    End Function

    Public Function show() As Boolean
        ' Returns True whatever the dialog result.
        theForm.ShowDialog()
        show = True
    End Function

    Public Function run() As Boolean
        run = theForm.run()
    End Function

    Public Function paramFormCancelIsPushed() As Boolean
        paramFormCancelIsPushed = m_paramFormCancelIsPushed
    End Function
End Class
