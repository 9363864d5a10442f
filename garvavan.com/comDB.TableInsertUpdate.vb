Option Compare Text
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Text
Imports TypeCode = System.TypeCode

Partial Public Class comDB

    ''' <summary>
    ''' Builds a key condition for lTableid from the values in lDataRow, using the key-field entry
    ''' cached in DBKeyHash. Modes 0 and 1 return field=value terms joined by "and". Mode 5 returns
    ''' comma-led value terms ending in ";". Any other mode returns the two-argument overload's
    ''' result unchanged. An error jumps to label 900, which sets k to 0 and resumes after the
    ''' failing statement.
    ''' </summary>
    Public Shared Function getKeyWhere(ByVal lMode As Integer, ByVal lTableid As String, ByVal lDataRow As DataRow) As String
        Dim i, j, k, idxc As Integer
        Dim mWhere As String = ""
        Dim KeyFld As String
        Dim mStr As New StringBuilder()

100:    On Error GoTo 900
102:    KeyFld = getKeyWhere(lMode, lTableid)
104:    Select Case lMode
            ' When the table has no cached entry, the lookup is retried only if more than 600
            ' units of Now.Ticks / tickBase have passed since DBIdxTick. This limits how often a
            ' missing table causes the two-argument overload to run again.
            Case 0, 1, 5 '0把条件置于WHERE语句中  1把条件置于KEY语句中
106:            k = DBKeyHash.Contains(lTableid)
108:            If Not k Then
110:                If DBIdxTick + 600 < Now.Ticks / tickBase Then
112:                    KeyFld = getKeyWhere(lMode, lTableid)
114:                    k = DBKeyHash.Contains(lTableid)
116:                    DBIdxTick = Now.Ticks() / tickBase
                    End If
                End If
148:            If k Then
                    ' The entry holds count key fields in keyfld, each with a type code in attr.
                    ' An attr of 0 means the code is not worked out yet, since getDataKeyType
                    ' never returns 0.
                    Dim KeyIdxInfo As DBIdxCls = CType(DBKeyHash(lTableid), DBIdxCls)
150:                idxc = 0
                    ' A null key value is first written back into the row, as 0 for numeric
                    ' columns (getDataType below 10) and as an empty string otherwise, so the
                    ' condition compares against a value rather than null.
                    With KeyIdxInfo
152:                    .mark = 1
154:                    For j = 0 To .count - 1
156:                        k = 1
158:                        If lDataRow.Table.Columns.Contains(.keyfld(j)) Then
160:                            If IsDBNull(lDataRow.Item(.keyfld(j))) Then
162:                                If getDataType(lDataRow.Table.Columns(.keyfld(j)).DataType) < 10 Then
164:                                    lDataRow.Item(.keyfld(j)) = 0
                                    Else
166:                                    lDataRow.Item(.keyfld(j)) = ""
                                    End If
                                End If
168:                            Select Case lMode
                                    ' Modes 0 and 1 write " and field". Mode 5 writes only a
                                    ' comma, so its terms carry the value without the field name,
                                    ' for example ",=3 ,=N'ab' ".
                                    Case 0, 1
170:                                    mStr.Append(" and ").Append(.keyfld(j))
                                    Case 5
174:                                    mStr.Append(",")
                                End Select
176:                            If .attr(j) = 0 Then
178:                                idxc += 1
180:                                .attr(j) = getDataKeyType(lDataRow.Item(.keyfld(j)))
                                End If
182:                            If .attr(j) < 10 Then
184:                                If lDataRow.Item(.keyfld(j)) = 0 Then
186:                                    mStr.Append("=0 ")
                                    Else
188:                                    mStr.Append("=").Append(Format(lDataRow.Item(.keyfld(j)), ""))
                                    End If
                                Else
                                    ' Codes of 10 and up are quoted: trailing spaces are cut and
                                    ' each single quote is doubled, so O'Neil becomes =N'O''Neil'
                                    ' . Codes below 10 write "=0 " for a zero value and otherwise
                                    ' the value formatted with an empty format string.
                                    Dim inStr As String
                                    Dim oldChar, newChar As String
190:                                inStr = RTrim(lDataRow.Item(.keyfld(j)))
192:                                oldChar = "'"
194:                                newChar = "''"
196:                                inStr = getReplace(inStr, oldChar, newChar)
198:                                mStr.Append("=N'").Append(inStr).Append("' ")
                                End If
                            End If
                        Next
200:                    If idxc > 0 Then
                            ' Runs only when this call filled in at least one attr code. The entry
                            ' is removed and added back under lTableid, so the computed codes are
                            ' found on later calls.
                            DBKeyHash.Remove(lTableid)
                            DBKeyHash.Add(KeyIdxInfo, lTableid)
                        End If
                    End With
                    Select Case lMode
                        ' Mid(mWhere, 5) drops the first four characters, " and", and keeps the
                        ' leading space, so " and id=3 and nm=N'a' " becomes " id=3 and nm=N'a' ".
                        Case 0, 1
202:                        mWhere = mStr.ToString()
204:                        If Len(mWhere) > 0 Then
206:                            mWhere = Mid(mWhere, 5)
                            End If
                        ' Mode 5 keeps the leading comma and adds ";". Its result is therefore
                        ' never empty here, and the column fallback below is skipped.
                        Case 5
210:                        mStr.Append(";")
212:                        mWhere = mStr.ToString()
                    End Select
                End If
214:            If Len(mWhere) = 0 Then
                    ' With no cached entry, or with no key field among the row's columns, the
                    ' condition comes from the row's first 16 columns (indexes 0 to 15). Nulls
                    ' become "is null". Numbers are written with up to 15 decimals. Text and dates
                    ' are quoted with single quotes doubled. Values with code 20 are left out.
                    With lDataRow.Table
216:                    For i = 0 To .Columns.Count - 1
218:                        If i > 15 Then Exit For
220:                        If IsDBNull(lDataRow.Item(i)) Then
222:                            mStr.Append(" and ").Append(.Columns(i).ColumnName).Append(" is null ")
                            Else
224:                            Select Case getDataKeyType(lDataRow.Item(i))
                                    Case 0 To 9
226:                                    mStr.Append(" and ").Append(.Columns(i).ColumnName)
228:                                    mStr.Append("=").Append(Format(lDataRow.Item(i), "#0.###############"))
                                    Case 10 To 19, 30 To 39
                                        Dim inStr As String = ""
                                        Dim oldChar, newChar As String
232:                                    inStr = Trim(lDataRow.Item(i))
234:                                    oldChar = "'"
236:                                    newChar = "''"
238:                                    inStr = getReplace(inStr, oldChar, newChar)
240:                                    mStr.Append(" and ").Append(.Columns(i).ColumnName)
242:                                    mStr.Append("=N'").Append(inStr).Append("' ")
                                End Select
                            End If
                        Next
                    End With
244:                mWhere = mStr.ToString()
246:                If Len(mWhere) > 0 Then
248:                    mWhere = Mid(mWhere, 5)
                    End If
                End If
250:            getKeyWhere = mWhere
            ' Modes other than 0, 1 and 5 return the two-argument overload's result as the whole
            ' answer.
            Case Else
252:            getKeyWhere = KeyFld
        End Select
254:    Exit Function
900:    k = 0
902:    Resume Next

    End Function

    ''' <summary>
    ''' Works like the overload above for modes 0 and 1, but prefixes each key field with lAlias and
    ''' a period, so lAlias "a" gives " a.id=3". It lowercases lTableid before the lookup and never
    ''' retries or stores the cached entry. On Error Resume Next skips any failing statement. Mode 5
    ''' and every other mode return the two-argument overload's result.
    ''' </summary>
    Public Shared Function getKeyWhere(ByVal lMode As Integer, ByVal lTableid As String, ByVal lDataRow As DataRow, ByVal lAlias As String) As String
        Dim i, j, k, idxc As Integer
        Dim mWhere As String = ""
        Dim KeyFld As String
        Dim mStr As New StringBuilder()

100:    On Error Resume Next
102:    lTableid = LCase(lTableid)
        ' MTableAlias stays Nothing when lAlias is empty. Appending Nothing to a StringBuilder
        ' adds no text, so the field names go out bare.
        Dim MTableAlias As String
104:    If Len(lAlias) > 0 Then MTableAlias = Trim(lAlias) & "."
106:    KeyFld = getKeyWhere(lMode, lTableid)
108:    Select Case lMode
            Case 0, 1 '0把条件置于WHERE语句中  1把条件置于KEY语句中
110:            k = DBKeyHash.Contains(lTableid)
112:            If k Then

114:                Dim KeyIdxInfo As DBIdxCls = CType(DBKeyHash(lTableid), DBIdxCls)

                    With KeyIdxInfo
118:                    .mark = 1
120:                    For j = 0 To .count - 1
122:                        If lDataRow.Table.Columns.Contains(.keyfld(j)) Then
124:                            .attr(j) = getDataKeyType(lDataRow.Item(.keyfld(j)))
                                ' attr is recomputed from the value on every call. getDataKeyType
                                ' returns 10 for any null, so a null key takes the column's
                                ' declared type code instead. A null in an Int32 column thus gets
                                ' code 1 and is filled with 0.
                                If IsDBNull(lDataRow.Item(.keyfld(j))) Then .attr(j) = getDataType(lDataRow.Table.Columns(.keyfld(j)).DataType)
126:                            If IsDBNull(lDataRow.Item(.keyfld(j))) Then
128:                                If .attr(j) < 10 Then
130:                                    lDataRow.Item(.keyfld(j)) = 0
                                    Else
132:                                    lDataRow.Item(.keyfld(j)) = ""
                                    End If
                                End If
134:                            mStr.Append(" and ").Append(MTableAlias).Append(.keyfld(j))
136:                            If .attr(j) < 10 Then
138:                                If lDataRow.Item(.keyfld(j)) = 0 Then
140:                                    mStr.Append("=0 ")
                                    Else
142:                                    mStr.Append("=").Append(Format(lDataRow.Item(.keyfld(j)), ""))
                                    End If
                                Else
                                    Dim inStr As String
                                    Dim oldChar, newChar As String
144:                                inStr = (RTrim(lDataRow.Item(.keyfld(j))))
146:                                oldChar = "'"
148:                                newChar = "''"
150:                                inStr = getReplace(inStr, oldChar, newChar)
152:                                mStr.Append("=N'").Append(inStr).Append("' ")
                                End If
                            End If
                        Next
                    End With
160:                mWhere = mStr.ToString()
162:                If Len(mWhere) > 0 Then
164:                    mWhere = Mid(mWhere, 5)
                    End If
                End If
166:            If Len(mWhere) = 0 Then
                    ' This fallback matches the one above but never applies the alias. It also
                    ' skips any column whose name contains "sys", matched without regard to case
                    ' under Option Compare Text.
                    With lDataRow.Table
168:                    For i = 0 To .Columns.Count - 1
170:                        If i > 15 Then Exit For
172:                        If InStr(1, .Columns(i).ColumnName, "sys") = 0 Then
                                If IsDBNull(lDataRow.Item(i)) Then
                                    mStr.Append(" and ").Append(.Columns(i).ColumnName).Append(" is null ")
                                    Continue For
                                End If
174:                            Select Case getDataKeyType(lDataRow.Item(i))
                                    Case 0 To 9
176:                                    mStr.Append(" and ").Append(.Columns(i).ColumnName)
178:                                    mStr.Append("=").Append(Format(lDataRow.Item(i), "#0.###############"))
                                    Case 10 To 19, 30 To 39
182:                                    mStr.Append(" and ").Append(.Columns(i).ColumnName)
                                        Dim inStr As String
                                        Dim oldChar, newChar As String
184:                                    inStr = Trim(lDataRow.Item(i))
186:                                    oldChar = "'"
188:                                    newChar = "''"
190:                                    inStr = getReplace(inStr, oldChar, newChar)
192:                                    mStr.Append("=N'").Append(inStr).Append("' ")
                                End Select
                            End If
                        Next
                    End With
194:                mWhere = mStr.ToString()
196:                If Len(mWhere) > 0 Then
198:                    mWhere = Mid(mWhere, 5)
                    End If
                End If
200:            getKeyWhere = mWhere
            Case Else
202:            getKeyWhere = KeyFld
        End Select

    End Function


    ''' <summary>
    ''' Maps a declared column type to the codes the insert and update builders switch on. Codes 0
    ''' to 9 are written bare as numbers, 10 to 19 and 30 to 39 are quoted, and 20 to 29 go out as
    ''' placeholders.
    ''' </summary>
    Public Shared Function getDataType(ByVal lVal As Type) As Integer
        '0 numric
        '1 short int
        '2 Single
        '10 char(10)  datarow.item(i) is String
        '20 image     datarow.item(i) is byte[]
        '30 datetime
        If lVal Is Nothing Then
            getDataType = 20
            Exit Function
        End If
        If lVal Is GetType(Byte()) Then
            getDataType = 20
            Exit Function
        End If
        Select Case Type.GetTypeCode(CType(lVal, Type))
            Case TypeCode.String
                getDataType = 10
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                getDataType = 1
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                getDataType = 2
            Case TypeCode.DateTime
                getDataType = 30
            ' Types with no numeric, text or date TypeCode, such as Boolean, Char or Guid, reach
            ' this branch. They get 20 unless they are one of the three SqlTypes checked here.
            Case Else
                If lVal Is GetType(System.Data.SqlTypes.SqlMoney) Then
                    getDataType = 2
                ElseIf lVal Is GetType(System.Data.SqlTypes.SqlByte) Then
                    getDataType = 1
                ElseIf lVal Is GetType(System.Data.SqlTypes.SqlDateTime) Then
                    getDataType = 30
                Else
                    getDataType = 20
                End If
        End Select

    End Function

    ''' <summary>
    ''' Works from a value rather than a declared type, so its results differ from getDataType.
    ''' Boolean gives 1 and Char gives 10. SByte and the unsigned integers fall through to 10. Any
    ''' value with TypeCode.Object, such as a byte array, gives 20. Nothing and DBNull give 10. It
    ''' never returns 0, which lets getKeyWhere treat an attr of 0 as not yet computed.
    ''' </summary>
    Public Shared Function getDataKeyType(ByVal lVal As Object) As Integer
        '0 numric
        '1 short int
        '2 Single
        '10 char(10)  datarow.item(i) is String
        '20 image     datarow.item(i) is byte[]
        '30 datetime
        If lVal Is Nothing OrElse IsDBNull(lVal) Then
            getDataKeyType = 10
            Exit Function
        End If
        Select Case Type.GetTypeCode(lVal.GetType)
            Case TypeCode.Char, TypeCode.String
                getDataKeyType = 10
            Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                getDataKeyType = 1
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                getDataKeyType = 2
            Case TypeCode.DateTime
                getDataKeyType = 30
            Case TypeCode.Object
                getDataKeyType = 20
            Case Else
                getDataKeyType = 10
        End Select
    End Function
    ''' <summary>
    ''' The new column gets DataColumn's default String type.
    ''' </summary>
    Public Shared Sub tableAddColumn(ByVal lTable As DataTable, ByVal lColName As String)
        Dim mCol As New DataColumn(lColName)
        lTable.Columns.Add(mCol)
    End Sub
    ''' <summary>
    ''' lData must hold at least one item per column, in column order. A negative lrow appends the
    ''' row; any other value inserts it at that position.
    ''' </summary>
    Public Shared Sub tableAddRow(ByVal LTable As DataTable, ByVal lData() As String, ByVal lrow As Integer)
        Dim i As Integer
        Dim mRow As DataRow
        mRow = LTable.NewRow
        For i = 0 To LTable.Columns.Count - 1
            mRow(i) = lData(i)
        Next
        If lrow < 0 Then
            LTable.Rows.Add(mRow)
        Else
            LTable.Rows.InsertAt(mRow, lrow)
        End If
    End Sub
    ''' <summary>
    ''' Doubles each single quote and closes the quote, with preChar as the opening, so "O'Neil"
    ''' gives preChar &amp; "O''Neil' ".
    ''' </summary>
    Public Shared Function getFldValue(ByVal lVal As String) As String
        getFldValue = preChar & Replace(lVal, "'", "''") & "' "
    End Function
    ''' <summary>
    ''' Only null cells change. Columns with codes 0 to 9 get 0, text and date columns get "", and
    ''' code-20 columns stay null.
    ''' </summary>
    Public Shared Sub rowInit(ByVal lTable As DataTable, ByVal lRow As DataRow)
        Dim i As Integer
        For i = 0 To lTable.Columns.Count - 1
            If IsDBNull(lRow.Item(i)) Then
                Select Case getDataType(lTable.Columns(i).DataType)
                    Case 0 To 9
                        lRow.Item(i) = 0
                    Case 10 To 19, 30 To 39
                        lRow.Item(i) = ""
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds and runs one INSERT of lData into TblSet(lDsIdx).orgtbl, listing every column of the
    ''' table found through TblSet(lDsIdx).dbidx and .tableid. DBSet(...).mode picks the path: modes
    ''' 0 and 1 use a SqlCommand, mode 2 an OleDbCommand, and mode 3 plain statement text. Returns
    ''' -1 when the run gives a positive result and 0 otherwise.
    ''' </summary>
    Public Shared Function tableInsert(ByVal lDsIdx As Integer, ByVal lData As DataRow) As Integer
        Dim ix, i As Integer
        Dim kn As Integer
        Dim mStmt, mFld, mVal As String
        Dim cnField, cnValue As String
        Dim mParaName As String '参数名
        Dim mParaCount As Integer
        Dim mDBidx As Integer
        Dim mPrechar As String
        Dim ret As Integer = 0
        Dim sBldField, sBldVal As New StringBuilder()
        Dim mTable As DataTable = DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)
        Dim gSqlCommand As SqlCommand
        Dim gOleDbCommand As OleDbCommand
        cnField = ""
        cnValue = ""
        mParaCount = 0
        mDBidx = TblSet(lDsIdx).dbidx
        mPrechar = preChar

        ' Mode 2 opens text values with a plain single quote instead of preChar.
        Select Case DBSet(mDBidx).mode
            Case 2
                mPrechar = "'"
        End Select
        executeSqlCommit()
        mStmt = "insert into " & TblSet(lDsIdx).orgtbl
        For i = 0 To mTable.Columns.Count - 1
            sBldField.Append(",").Append(mTable.Columns(i).ColumnName)
            ' Values are written inline by column type. A null numeric becomes 0. A value that
            ' IsNumeric accepts is appended as is. One whose Val is 0 becomes 0. Any other value
            ' goes through getValue and Format.
            Select Case getDataType(mTable.Columns(i).DataType)
                Case 0 To 9
                    If IsDBNull(lData.Item(i)) Then
                        sBldVal.Append(",0")
                    ElseIf IsNumeric(lData.Item(i)) Then
                        sBldVal.Append(",").Append(lData.Item(i))
                    ElseIf Val(lData.Item(i)) = 0 Then
                        sBldVal.Append(",0")
                    Else
                        sBldVal.Append(",").Append(Format(getValue(lData.Item(i)), ""))
                    End If
                ' Null or blank text becomes ' ', a single space. Other text has its quotes
                ' doubled and is then trimmed and wrapped, so " a'b " gives a''b between the
                ' opening and the closing quote.
                Case 10 To 19, 30 To 39
                    If IsDBNull(lData.Item(i)) Then
                        sBldVal.Append(",' '")
                    Else
                        If Len(Trim(lData.Item(i))) = 0 Then
                            sBldVal.Append(",' '")
                        Else
                            mVal = Replace(lData.Item(i), "'", "''")
                            If Len(mVal) < 256 Then
                                sBldVal.Append(",").Append(mPrechar).Append(Trim(mVal)).Append("'")
                            Else
                                sBldVal.Append(",").Append(mPrechar).Append(Trim(mVal)).Append("'")
                            End If
                        End If
                    End If
                ' Binary columns are never written inline. Mode 2 writes a positional ?, and other
                ' modes write @column@ and count it in mParaCount.
                Case 20 To 29
                    Select Case DBSet(mDBidx).mode
                        Case 2
                            sBldVal.Append(",?")
                        Case Else
                            sBldVal.Append(",@").Append(mTable.Columns(i).ColumnName).Append("@")
                            mParaCount += 1
                    End Select
            End Select
        Next
        cnField = sBldField.ToString()
        cnValue = sBldVal.ToString()
        ' Mid(..., 2) drops the leading comma of each list. With columns id (5), nm ("x") and pic
        ' (bytes) in mode 0, and P standing for preChar, this gives "insert into T ( id,nm,pic )
        ' values ( 5,Px',@pic@)".
        curExecSql = mStmt & " ( " & Mid(cnField, 2) & " ) values ( " & Mid(cnValue, 2) & ")"
        Select Case DBSet(mDBidx).mode
            Case 0, 1
                gSqlCommand = getSqlCommand(mDBidx, curExecSql)
            Case 2
                gOleDbCommand = getSqlCommand(mDBidx, curExecSql)
            Case 3
                mStmt = curExecSql & ""
        End Select

        ' Runs only when @column@ placeholders were written. Modes 0 and 1 bind each binary column
        ' as an Image parameter named @column@. Mode 3 appends "|||@column@[" and the encodeText
        ' output to the statement text, using an empty string for a null value.
        If mParaCount > 0 Then
            For i = 0 To mTable.Columns.Count - 1
                kn = getDataType(mTable.Columns(i).DataType)
                If kn >= 20 And kn <= 29 Then
                    Select Case DBSet(mDBidx).mode
                        Case 0, 1
                            mParaName = "@" & mTable.Columns(i).ColumnName & "@"
                            gSqlCommand.Parameters.Add(mParaName, SqlDbType.Image)
                            gSqlCommand.Parameters.Item(mParaName).Value = lData.Item(i)
                        Case 2
                            gOleDbCommand.Parameters.Add(New OleDbParameter(mTable.Columns(i).ColumnName, lData.Item(i)))
                        Case 3
                            mParaName = "@" & mTable.Columns(i).ColumnName & "@"
                            If IsDBNull(lData.Item(i)) Then
                                mStmt &= "|||" & mParaName & "[" & encodeText(0, "")
                            Else
                                mStmt &= "|||" & mParaName & "[" & encodeText(0, lData.Item(i))
                            End If
                    End Select
                End If
            Next
        End If
        Select Case DBSet(mDBidx).mode
            Case 0, 1
                ret = executeCommand(TblSet(lDsIdx).dbidx, gSqlCommand, "新增資料鍵值重複")
            Case 2
                ret = executeCommand(TblSet(lDsIdx).dbidx, gOleDbCommand, "新增資料鍵值重複")
            Case 3
                ' In mode 3 the statement runs at once through executeCommand when batchOn is 0 or
                ' binary data is present, and with binary data the pending batch is committed
                ' first. Otherwise the text goes to executeSql and the result counts as 1.
                If batchOn = 0 OrElse mParaCount > 0 Then
                    If mParaCount > 0 Then
                        executeSqlCommit()
                    End If
                    curExecSql = mStmt & ""
                    ret = executeCommand(TblSet(lDsIdx).dbidx, mStmt, "新增資料鍵值重複")
                Else
                    executeSql(TblSet(lDsIdx).dbidx, mStmt)
                    ret = 1
                End If
        End Select
        If ret > 0 Then
            Return (-1)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Builds and runs "update orgtbl set col=value,... where lKey" over every column, with the
    ''' same inline value rules and binary placeholders as tableInsert. lKey is appended exactly as
    ''' given. An empty lKey shows a message and returns 0 without running anything. Otherwise
    ''' returns -1 when the run result is 0 or more, and 0 when it is negative.
    ''' </summary>
    Public Shared Function tableUpdate(ByVal lDsIdx As Integer, ByVal lData As DataRow, ByVal lKey As String) As Integer
        Dim ix, i As Integer
        Dim kn As Integer
        Dim mStmt, mFld, mVal, mValX As String
        Dim cnField, cnValue As String
        Dim mParaName As String '参数名
        Dim mParaCount As Integer
        Dim mDBidx, mret As Integer
        Dim mPrechar As String
        Dim sBldField As New StringBuilder

        Dim mTable As DataTable = DBSet(TblSet(lDsIdx).dbidx).DS.Tables(TblSet(lDsIdx).tableid)
        Dim gOleDbCommand As OleDbCommand
        Dim gSqlCommand As SqlCommand

        cnValue = ""
        mParaCount = 0
        mDBidx = TblSet(lDsIdx).dbidx
        mPrechar = preChar
        mret = 0
        If Len(lKey) = 0 Then
            Call showDBMessage("資料鍵值未定義 (" & TblSet(lDsIdx).orgtbl & ")", "")
            Return 0
        End If

        Select Case DBSet(mDBidx).mode
            Case 2
                mPrechar = "'"
        End Select
130:    mStmt = "update " & TblSet(lDsIdx).orgtbl
        gString = ""
170:    For i = 0 To mTable.Columns.Count - 1
            sBldField.Append(",").Append(mTable.Columns(i).ColumnName).Append("=")
            Select Case getDataType(mTable.Columns(i).DataType)
                Case 0 To 9
                    If IsDBNull(lData.Item(i)) Then
                        sBldField.Append("0")
                    ElseIf IsNumeric(lData.Item(i)) Then
                        sBldField.Append(lData.Item(i))
                    ElseIf Val(lData.Item(i)) = 0 Then
                        sBldField.Append("0")
                    Else
                        sBldField.Append(Format(getValue(lData.Item(i)), ""))
                    End If
                Case 10 To 19, 30 To 39
                    If IsDBNull(lData.Item(i)) Then
                        sBldField.Append("' '")
                    Else
                        ' The trimmed text is written back into lData, so the caller's row changes
                        ' as well. An empty value after escaping becomes ' '.
                        lData.Item(i) = Trim(lData.Item(i))
                        mValX = getReplace(lData.Item(i), "'", "''")
                        If Len(mValX) = 0 Then
                            sBldField.Append("' '")
                        Else
                            If Len(mValX) < 256 Then
                                sBldField.Append(mPrechar).Append(mValX).Append("'")
                            Else
                                sBldField.Append(mPrechar).Append(mValX).Append("'")
                            End If
                        End If
                    End If
                Case 20 To 29
                    Select Case DBSet(mDBidx).mode
                        Case 2
                            sBldField.Append("?")
                        Case Else
                            sBldField.Append("@").Append(mTable.Columns(i).ColumnName).Append("@")
                            mParaCount += 1
                    End Select
            End Select
        Next
        cnField = sBldField.ToString()

        ' For lKey "id=5" and the columns id, nm and pic, with P standing for preChar, the text is
        ' "update T set id=5,nm=Px',pic=@pic@ where id=5".
        curExecSql = mStmt & " set " & Mid(cnField, 2) & " where " & lKey
        Select Case DBSet(mDBidx).mode
            Case 0, 1
                gSqlCommand = getSqlCommand(mDBidx, curExecSql)
            Case 2
                gOleDbCommand = getSqlCommand(mDBidx, curExecSql)
            Case 3
                mStmt = curExecSql & ""
        End Select
        If mParaCount > 0 Then
            For i = 0 To mTable.Columns.Count - 1
                kn = getDataType(mTable.Columns(i).DataType)
                If kn >= 20 And kn <= 29 Then
                    Select Case DBSet(mDBidx).mode
                        Case 0, 1
                            mParaName = "@" & mTable.Columns(i).ColumnName & "@"
                            gSqlCommand.Parameters.Add(mParaName, SqlDbType.Image)
                            gSqlCommand.Parameters.Item(mParaName).Value = lData.Item(i)
                        Case 2
                            gOleDbCommand.Parameters.Add(New OleDbParameter(mTable.Columns(i).ColumnName, lData.Item(i)))
                        Case 3
                            mParaName = "@" & mTable.Columns(i).ColumnName & "@"
                            If IsDBNull(lData.Item(i)) Then
                                mStmt &= "|||" & mParaName & "[" & encodeText(0, "")
                            Else
                                mStmt &= "|||" & mParaName & "[" & encodeText(0, lData.Item(i))
                            End If
                    End Select
                End If
            Next
        End If
        curExecSql = mStmt
        Select Case DBSet(mDBidx).mode
            Case 0, 1
                mret = executeCommand(TblSet(lDsIdx).dbidx, gSqlCommand)
            Case 2
                mret = executeCommand(TblSet(lDsIdx).dbidx, gOleDbCommand)
            Case 3
                curExecSql = mStmt & ""
                ' Follows the same mode 3 rule as tableInsert: run at once when batchOn is 0 or
                ' binary data is present, otherwise pass the text to executeSql and take 1 as the
                ' result.
                If batchOn = 0 OrElse mParaCount > 0 Then
                    If mParaCount > 0 Then
                        executeSqlCommit()
                    End If
                    mret = executeCommand(TblSet(lDsIdx).dbidx, mStmt)
                Else
                    executeSql(TblSet(lDsIdx).dbidx, mStmt)
                    mret = 1
                End If
        End Select
        ' A result of 0 also returns -1 here, while tableInsert needs a positive result.
        If mret >= 0 Then
            Return (-1)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Passes the table id from TblSet(lDsIdx), with the new and old rows, to the four-argument
    ''' tableUpdate.
    ''' </summary>
    Public Shared Function tableUpdate(ByVal lDsIdx As Integer, ByVal lData As DataRow, ByVal gOldData As DataRow) As Integer
        tableUpdate = tableUpdate(lDsIdx, TblSet(lDsIdx).tableid, lData, gOldData)
    End Function
End Class
