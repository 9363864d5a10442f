' Declares the menu form's controls plus public arrays and counters that outside code can read and
' write as menu state; the constructor builds the controls and Dispose releases them.
Imports System.Data.SqlClient
Imports garvavan.com

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class garvavanMenu
    Inherits System.Windows.Forms.Form

    'Windows Form 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents errMsg As garvavan.com.Label
    Friend WithEvents sendMsg As garvavan.com.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents helpmsg As garvavan.com.Label
    Friend WithEvents mainFlow As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents mainCmd1 As garvavan.com.Button
    Friend WithEvents mainCmd2 As garvavan.com.Button
    Friend WithEvents mainCmd3 As garvavan.com.Button
    Friend WithEvents mainCmd4 As garvavan.com.Button
    Friend WithEvents mainCmd5 As garvavan.com.Button
    Friend WithEvents mainCmd6 As garvavan.com.Button
    Friend WithEvents mainCmd7 As garvavan.com.Button
    Friend WithEvents mainCmd8 As garvavan.com.Button
    Friend WithEvents mainCmd9 As garvavan.com.Button
    Friend WithEvents mainCmd10 As garvavan.com.Button
    Friend WithEvents mainCmd11 As garvavan.com.Button
    Friend WithEvents mainCmd12 As garvavan.com.Button
    Friend WithEvents mainCmd13 As garvavan.com.Button
    Friend WithEvents mainCmd14 As garvavan.com.Button
    Friend WithEvents mainCmd15 As garvavan.com.Button
    Friend WithEvents mainCmd16 As garvavan.com.Button
    Friend WithEvents mainCmd17 As garvavan.com.Button
    Friend WithEvents mainCmd18 As garvavan.com.Button
    Friend WithEvents mainCmd19 As garvavan.com.Button
    Friend WithEvents mainCmd38 As garvavan.com.Button
    Friend WithEvents mainCmd39 As garvavan.com.Button
    Friend WithEvents mainCmd40 As garvavan.com.Button
    Friend WithEvents mainCmd41 As garvavan.com.Button
    Friend WithEvents mainCmd42 As garvavan.com.Button
    Friend WithEvents mainCmd43 As garvavan.com.Button
    Friend WithEvents mainCmd20 As garvavan.com.Button
    Friend WithEvents mainCmd21 As garvavan.com.Button

    Public pForm As valsaNor
    ''' <summary>
    ''' In Visual Basic the number in parentheses is the upper index, so parmCom holds six strings
    ''' (0 to 5), and menuIdx and menuPgmId below each hold 51 entries (0 to 50).
    ''' </summary>
    Public parmCom(5) As String
    Public menuIdx(50) As Integer
    Public menuPgmId(50) As String
    ''' <summary>
    ''' menuCnt and menuPrvIdx each hold 21 entries (0 to 20), a smaller range than the 0 to 50 of
    ''' menuIdx and menuPgmId.
    ''' </summary>
    Public menuCnt(20) As Integer
    Public menuPrvIdx(20) As Integer
    ''' <summary>
    ''' These counters start at zero, and fields without an initializer, such as gotacMark, also
    ''' default to zero.
    ''' </summary>
    Public menuLvl As Integer = 0
    Public gotacMark As Integer
    Public gMainSub As Integer
    Public gSlfStart As Integer
    Public gOrgStart As Integer = 0
    Public gCurIdx As Integer = 0
    Public gCurMenu As Integer = 0
    Public updMenuMk As Integer = 0
    Public menuTot As Integer = 0

    ''' <summary>
    ''' Calls InitializeComponent, which creates the controls held by the fields above.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form's Dispose run even if disposing the components
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing is True), not on
            ' the finalizer path.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
