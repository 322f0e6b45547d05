' Holds the dictionary keys and English source texts for on-screen text, plus routines that pass a
' form's text through Translate4Display. TranslateForm takes the form title from the form's Tag,
' then hands the form's Controls to TranslateControls, which calls TranslateControl on each
' control in turn. Every routine catches its own exceptions and passes the reflected type name,
' method name and message to ErrHnd. None of them rethrows.
Option Explicit On
Option Strict On

Module ModL10n

    Friend Const DICT_COMPONENT As String = "APLT"

    ''' <summary>
    ''' Context key under which the CLSENUM_MESSAGE texts below are grouped.
    ''' </summary>
    Friend Const DICT_CONTEXT_CLSENUM As String = "clsEnum"

    ''' <summary>
    ''' Category keys for Translate4Display; TranslateForm passes DICT_CATEGORY_FORMTITLE when it
    ''' sets a form title.
    ''' </summary>
    Friend Const DICT_CATEGORY_FORMTITLE As String = "FormTitle"
    Friend Const DICT_CATEGORY_MSGBOX As String = "MsgBox"

    ''' <summary>
    ''' English source texts for confirmation dialogs. Each ROW1 and ROW2 pair holds the two lines
    ''' of one message.
    ''' </summary>
    Friend Const SAVE_TITLE As String = "Save"
    Friend Const SAVE_MESSAGE_ROW1 As String = "Do you want to save the changes you have made?"
    Friend Const SAVE_MESSAGE_ROW2 As String = "Please confirm."
    Friend Const DELETE_TITLE As String = "Delete"
    Friend Const DELETEROW_MESSAGE_ROW1 As String = "Do you want to delete the selected row(s)? Please, confirm."
    Friend Const DELETEROW_MESSAGE_ROW2 As String = "(Be aware, if you press the button [Yes] the row(s) will be removed. This operation cannot be undone)"
    Friend Const DELETEVIEW_MESSAGE_ROW1 As String = "Do you want to delete the selected view(s) definition? Please, confirm."
    Friend Const DELETEVIEW_MESSAGE_ROW2 As String = "(Be aware, if you press the button [Yes] the view(s) definition will be removed. This operation cannot be undone)"
    Friend Const DELETECOLUMN_MESSAGE_ROW1 As String = "Do you want to delete the selected column(s) definition? Please, confirm."
    Friend Const DELETECOLUMN_MESSAGE_ROW2 As String = "(Be aware, if you press the button [Yes] the column(s) definition will be removed. This operation cannot be undone)"
    Friend Const CLEAR_TITLE As String = "Clear"
    Friend Const CLEARCELL_MESSAGE_ROW1 As String = "Do you want to clear the selected cell(s)? Please, confirm."
    Friend Const CLEARCELL_MESSAGE_ROW2 As String = "(Be aware, if you press the button [Yes] the cell(s) will be cleared. This operation cannot be undone)"

    ''' <summary>
    ''' Source texts for connection states and port or device results, under the clsEnum context.
    ''' </summary>
    Friend Const CLSENUM_MESSAGE_MSG1 As String = "Connection Error"
    Friend Const CLSENUM_MESSAGE_MSG2 As String = "Connected"
    Friend Const CLSENUM_MESSAGE_MSG3 As String = "Connection in progress"
    Friend Const CLSENUM_MESSAGE_MSG4 As String = "Disconnection in progress"
    Friend Const CLSENUM_MESSAGE_MSG5 As String = "Default good response"
    Friend Const CLSENUM_MESSAGE_MSG6 As String = "The computer does not have a COM port of the number specified"
    Friend Const CLSENUM_MESSAGE_MSG7 As String = "No valid Bluetooth devices were found at the specified COM port"
    Friend Const CLSENUM_MESSAGE_MSG8 As String = "Waiting for confirmation of the Bluetooth connection to the BTCVT"

    ''' <summary>
    ''' The result is the Native text exactly as given, because Context and Category do not change
    ''' it. For example, Native "Save" returns "Save".
    ''' </summary>
    Friend Function Translate4Display(ByVal Context As String, ByVal Category As String, ByVal Native As String) As String
        Dim sRetVal As String = Native
        Try
            sRetVal = Native

        Catch ex As Exception
            ' The catch does not rethrow, so the caller still gets sRetVal, which already holds
            ' Native.
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
        End Try
        Return sRetVal
    End Function

    Friend Sub TranslateForm(ByRef frm As System.Windows.Forms.Form, ByVal context As String)
        Try
            If Not (IsNothing(frm)) Then
                'translate the form title
                Dim strText As String = ""
                ' A form with no Tag gets an empty title rather than an error.
                If Not (frm.Tag Is Nothing) Then strText = frm.Tag.ToString
                frm.Text = Translate4Display(context, DICT_CATEGORY_FORMTITLE, strText)

                'call for the controls translation
                TranslateControls(frm.Controls, context)

            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
        End Try
    End Sub

    Friend Sub TranslateControls(ByRef ctrls As System.Windows.Forms.Control.ControlCollection, ByVal Context As String)
        Try
            If Not (ctrls Is Nothing) Then
                ' An empty collection skips the loop, and a Nothing collection does nothing.
                If (ctrls.Count > 0) Then
                    'translate forms controls
                    For Each ctrl As System.Windows.Forms.Control In ctrls
                        TranslateControl(ctrl, Context)
                    Next
                End If
            End If

        Catch ex As Exception
            ErrHnd(System.Reflection.MethodBase.GetCurrentMethod().ReflectedType.FullName, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message, False)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' TranslateControls calls this once for each control in the collection it was given. Controls
    ''' nested inside those controls are not reached by that loop.
    ''' </summary>
    Friend Sub TranslateControl(ByRef ctrl As System.Windows.Forms.Control, ByVal Context As String)
    End Sub


End Module
