' Synchronises the SYSAPPMENU table with the MenuStrip entries of a given form, as part of the
' partial clsMyApp class. insertMenu walks up to four menu levels twice: once to count the
' entries, then again to insert or update each named entry and record its name in ArrMenu. It then
' reads back every stored menu row and deletes any row whose code is not in that array, along with
' its user and group links. It also assigns toolbar names to a fixed set of menu codes. Statements
' are built in the strSQL member and run through SQLExecuteSQL and SQLOpenDataSet, with isAccess
' choosing N-prefixed or plain literals.
Imports System.Runtime.InteropServices
Imports System.Data.sqlClient
Imports System.Data.DataSet
Imports System.Resources
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class clsMyApp
    Inherits clsMyApp_Parent
#Region "Insert Menu and Menu same Components"
    ''' <summary>
    ''' Sub-items that are not ToolStripMenuItem, such as separators, are skipped at the second to
    ''' fourth levels, but every top-level item of a MenuStrip is counted and processed. Both passes
    ''' must apply the same type tests so that the count matches the number of names stored;
    ''' otherwise ArrMenu would run out of slots or keep unused ones.
    ''' </summary>
    Public Sub insertMenu(ByVal frm As Form)
        ' The first pass only counts menu entries to size ArrMenu before the second pass fills it.
        ' It counts all four levels.
        Dim countMenu As Integer = 0
        ' Only direct children of the form are examined, so a MenuStrip placed inside a panel or
        ' other container is not found.
        For Each ctrl_Frm As Object In frm.Controls

            Dim ctrl_Frm_Class As String = ctrl_Frm.GetType.ToString
            ' The comparison uses the exact runtime type name, so a class derived from MenuStrip
            ' does not match.
            If ctrl_Frm_Class = "System.Windows.Forms.MenuStrip" Then
                For Each menuParent As Object In ctrl_Frm.Items
                    Dim GetMenu As String = menuParent.name
                    countMenu = countMenu + 1
                    For Each menuChild As Object In menuParent.DropDownItems
                        Dim GetSubClassMenu As String = menuChild.GetType.ToString
                        If GetSubClassMenu = "System.Windows.Forms.ToolStripMenuItem" Then
                            Dim GetSubMenu As String = menuChild.name
                            countMenu = countMenu + 1
                            For Each menuChildChild As Object In menuChild.DropDownItems
                                Dim GetSubClassMenuNext As String = menuChildChild.GetType.ToString
                                If GetSubClassMenuNext = "System.Windows.Forms.ToolStripMenuItem" Then
                                    Dim GetSubMenuNext As String = menuChildChild.name
                                    countMenu = countMenu + 1
                                    For Each menuChildChildChild As Object In menuChildChild.DropDownItems
                                        If menuChildChildChild.GetType.ToString = "System.Windows.Forms.ToolStripMenuItem" Then
                                            countMenu = countMenu + 1
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next

        ' VB array declarations give the upper bound, so ArrMenu(countMenu) has countMenu + 1
        ' slots. For example, a strip with one top item holding two commands and a separator
        ' counts 3 and gets slots 0 to 3; the second pass fills 0 to 2, and slot 3 stays Nothing.
        Dim ArrMenu(countMenu) As String
        ' The counter is reset and reused as the next free index into ArrMenu.
        countMenu = 0
        For Each ctrl_Frm As Object In frm.Controls
            Dim ctrl_Frm_Class As String = ctrl_Frm.GetType.ToString
            If ctrl_Frm_Class = "System.Windows.Forms.MenuStrip" Then
                For Each menuParent As Object In ctrl_Frm.Items

                    ' The name is stored before the blank-text and blank-name test, so an entry
                    ' that is never written to the table still protects a stored row with the same
                    ' code from the deletion step later.
                    ArrMenu(countMenu) = Trim(menuParent.Name)
                    countMenu = countMenu + 1
                    Dim GetIDMenuFather As Integer
                    ' Trim turns a Nothing tag into an empty string, so an untagged item gets
                    ' ParentID 0. A non-blank tag is passed to GetMenuID, and its result is
                    ' written as ParentID.
                    If Trim(menuParent.tag) = "" Then
                        GetIDMenuFather = 0
                    Else
                        GetIDMenuFather = GetMenuID(menuParent.tag)
                    End If

                    If Trim(menuParent.text) <> "" And Trim(menuParent.Name) <> "" Then
                        Dim Check As Boolean
                        ' A CheckMenu result of 0 is treated as no row with this code, which leads
                        ' to an insert. Any other value is used as the MenuID to update, and
                        ' CheckMenu is called again when the update text is built.
                        Check = CheckMenu(menuParent.Name) = 0

                        If Check = True Then
                            If isAccess = False Then
                                ' Single quotes are doubled so each value stays inside its
                                ' literal; for example, a caption Stock's list becomes N'Stock''s
                                ' list'. The N prefix marks the literals as Unicode for the
                                ' non-Access database. MenuForm records the owning form's name.
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(menuParent.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuFather & ", N'" & Replace(Trim(menuParent.Name), "'", "''") & "')"
                            Else
                                ' The Access form of the statement is the same but without the N
                                ' prefix.
                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(menuParent.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuFather & ", '" & Replace(Trim(menuParent.Name), "'", "''") & "')"
                            End If
                        Else
                            If isAccess = False Then
                                ' An update refreshes caption, parent and code, but leaves
                                ' MenuForm as it was first stored.
                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(menuParent.Text), "'", "''") & "', ParentID = " & GetIDMenuFather & ", MenuCode = N'" & Replace(Trim(menuParent.Name), "'", "''") & "' Where MenuID = " & CheckMenu(menuParent.Name)
                            Else
                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(menuParent.Text), "'", "''") & "', ParentID = " & GetIDMenuFather & ", MenuCode = '" & Replace(Trim(menuParent.Name), "'", "''") & "' Where MenuID = " & CheckMenu(menuParent.Name)
                            End If
                        End If

                        ' Each level is written before its sub-items are visited, so a parent's
                        ' row is already in the table when its children are inserted.
                        SQLExecuteSQL(strSQL)
                    End If

                    ' Second level: only ToolStripMenuItem children are stored and written,
                    ' matching the test used when counting, which keeps countMenu within ArrMenu.
                    For Each menuChild As Object In menuParent.DropDownItems
                        Dim GetSubClassMenu As String = menuChild.GetType.ToString
                        If GetSubClassMenu = "System.Windows.Forms.ToolStripMenuItem" Then
                            ArrMenu(countMenu) = Trim(menuChild.Name)
                            countMenu = countMenu + 1
                            Dim GetIDMenu As Integer
                            If Trim(menuChild.tag) = "" Then
                                GetIDMenu = 0
                            Else
                                GetIDMenu = GetMenuID(menuChild.tag)
                            End If

                            If Trim(menuChild.text) <> "" And Trim(menuChild.Name) <> "" Then
                                Dim Check As Boolean
                                Check = CheckMenu(menuChild.Name) = 0
                                If Check = True Then
                                    If isAccess = False Then
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(menuChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenu & ", N'" & Replace(Trim(menuChild.Name), "'", "''") & "')"
                                    Else
                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(menuChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenu & ", '" & Replace(Trim(menuChild.Name), "'", "''") & "')"
                                    End If
                                Else
                                    If isAccess = False Then
                                        strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(menuChild.Text), "'", "''") & "', ParentID = " & GetIDMenu & ", MenuCode = N'" & Replace(Trim(menuChild.Name), "'", "''") & "' Where MenuID = " & CheckMenu(menuChild.Name)
                                    Else
                                        strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(menuChild.Text), "'", "''") & "', ParentID = " & GetIDMenu & ", MenuCode = '" & Replace(Trim(menuChild.Name), "'", "''") & "' Where MenuID = " & CheckMenu(menuChild.Name)
                                    End If
                                End If
                                SQLExecuteSQL(strSQL)
                            End If

                            ' Third-level items follow the same steps, and the value from
                            ' GetMenuID for their tag becomes ParentID.
                            For Each menuChildChild As Object In menuChild.DropDownItems
                                Dim GetSubClassMenuNext As String = menuChildChild.GetType.ToString
                                If GetSubClassMenuNext = "System.Windows.Forms.ToolStripMenuItem" Then
                                    ArrMenu(countMenu) = Trim(menuChildChild.Name)
                                    countMenu = countMenu + 1
                                    Dim GetIDMenuNext As Integer
                                    If Trim(menuChildChild.tag) = "" Then
                                        GetIDMenuNext = 0
                                    Else
                                        GetIDMenuNext = GetMenuID(menuChildChild.tag)
                                    End If

                                    If Trim(menuChildChild.text) <> "" And Trim(menuChildChild.Name) <> "" Then
                                        Dim Check As Boolean
                                        Check = CheckMenu(menuChildChild.Name) = 0
                                        If Check = True Then
                                            If isAccess = False Then
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(menuChildChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuNext & ", N'" & Replace(Trim(menuChildChild.Name), "'", "''") & "')"
                                            Else
                                                strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(menuChildChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuNext & ", '" & Replace(Trim(menuChildChild.Name), "'", "''") & "')"
                                            End If
                                        Else
                                            If isAccess = False Then
                                                ' At this level and the next, the update sets only
                                                ' MenuName and ParentID; MenuCode is not rewritten.
                                                strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(menuChildChild.Text), "'", "''") & "', ParentID = " & GetIDMenuNext & " Where MenuID = " & CheckMenu(menuChildChild.Name)
                                            Else
                                                strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(menuChildChild.Text), "'", "''") & "', ParentID = " & GetIDMenuNext & " Where MenuID = " & CheckMenu(menuChildChild.Name)
                                            End If
                                        End If
                                        SQLExecuteSQL(strSQL)
                                    End If

                                    ' This fourth level is the deepest one walked. Its entries are
                                    ' counted, stored and recorded like the others.
                                    For Each menuChildChildChild As Object In menuChildChild.DropDownItems
                                        Dim GetSubClassMenuLast As String = menuChildChildChild.GetType.ToString
                                        If GetSubClassMenuLast = "System.Windows.Forms.ToolStripMenuItem" Then
                                            ArrMenu(countMenu) = Trim(menuChildChildChild.Name)
                                            countMenu = countMenu + 1
                                            Dim GetIDMenuLast As Integer
                                            If Trim(menuChildChildChild.tag) = "" Then
                                                GetIDMenuLast = 0
                                            Else
                                                GetIDMenuLast = GetMenuID(menuChildChildChild.tag)
                                            End If

                                            ' As at the upper levels, an item with a blank caption
                                            ' or name is still recorded in ArrMenu but gets no
                                            ' insert or update.
                                            If Trim(menuChildChildChild.text) <> "" And Trim(menuChildChildChild.Name) <> "" Then
                                                Dim Check As Boolean
                                                Check = CheckMenu(menuChildChildChild.Name) = 0
                                                If Check = True Then
                                                    If isAccess = False Then
                                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values(N'" & Replace(Trim(menuChildChildChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuLast & ", N'" & Replace(Trim(menuChildChildChild.Name), "'", "''") & "')"
                                                    Else
                                                        strSQL = "Insert into SYSAPPMENU(MenuName, MenuForm, ParentID, MenuCode) Values('" & Replace(Trim(menuChildChildChild.text), "'", "''") & "', '" & Replace(frm.Name, "'", "''") & "'," & GetIDMenuLast & ", '" & Replace(Trim(menuChildChildChild.Name), "'", "''") & "')"
                                                    End If
                                                Else
                                                    If isAccess = False Then
                                                        strSQL = "Update SYSAPPMENU set MenuName = N'" & Replace(Trim(menuChildChildChild.Text), "'", "''") & "', ParentID = " & GetIDMenuLast & " Where MenuID = " & CheckMenu(menuChildChildChild.Name)
                                                    Else
                                                        strSQL = "Update SYSAPPMENU set MenuName = '" & Replace(Trim(menuChildChildChild.Text), "'", "''") & "', ParentID = " & GetIDMenuLast & " Where MenuID = " & CheckMenu(menuChildChildChild.Name)
                                                    End If
                                                End If
                                                SQLExecuteSQL(strSQL)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next
                Next
            End If
        Next

        Dim ds As New DataSet
        Dim check1 As Boolean = False
        ' The query has no MenuForm filter, so every stored menu row, whichever form created it,
        ' is compared against this form's names only.
        strSQL = "Select Menuid, Menucode from SYSAPPMENU"
        ' Only the first table of the returned DataSet is read below; if it has no rows, the
        ' cleanup and toolbar steps are skipped.
        ds = SQLOpenDataSet(strSQL, "Menu")

        Dim idmenu As Long
        Dim menucode As String

        If ds.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                ' MenuID is read as text and converted to Long by implicit conversion before being
                ' concatenated into the delete and update statements.
                idmenu = ds.Tables(0).Rows(i)("Menuid").ToString
                menucode = Trim(ds.Tables(0).Rows(i)("Menucode").ToString)
                check1 = False

                ' This is a linear search over the whole array, including the spare Nothing slot.
                ' Trim turns that slot into an empty string, so a row whose trimmed Menucode is
                ' blank finds a match and is kept.
                For idx As Integer = 0 To ArrMenu.Length - 1
                    If Trim(ds.Tables(0).Rows(i)("Menucode").ToString) = Trim(ArrMenu(idx)) Then
                        check1 = True
                        Exit For
                    End If
                Next

                If check1 = False Then
                    ' Link rows in SYSAPPMENU_USER and SYSAPPMENU_GROUP are removed before the
                    ' menu row itself, so no user or group entry is left referring to the deleted
                    ' MenuID.
                    strSQL = "Delete from SYSAPPMENU_USER Where MenuId = " & idmenu
                    SQLExecuteSQL(strSQL)
                    strSQL = "Delete from SYSAPPMENU_GROUP Where MenuId = " & idmenu
                    SQLExecuteSQL(strSQL)
                    strSQL = "Delete from SYSAPPMENU Where MenuId = " & idmenu
                    SQLExecuteSQL(strSQL)
                End If

                ' For kept rows, a fixed set of menu codes is tied to named toolbar entries
                ' through MenuBar. Codes are compared exactly after trimming, and rows with other
                ' codes keep whatever MenuBar they already hold. These updates run on every call,
                ' whether or not the value has changed.
                If check1 = True Then
                    'Cap nhat menu bar
                    If menucode = "mnu1DKMTKNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiNhap' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu2TimtokhaiNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiNhap' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu3DKMTKXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolToKhaiXuat' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu4TimtokhaiXK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolTimToKhaiXuat' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu1BaocaoTKXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHang' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu2BaocaoTonghangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoTongHang' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu3BaocaoChitiethangXNK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBaoCaoHangChiTiet' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu5QuanlyTK" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolQuanLyTK' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu22SaoluuDL" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolBackup' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu25KhoaCT" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolKhoaChuongTrinh' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                    If menucode = "mnu1Hepl" Then
                        strSQL = "Update SYSAPPMENU set MenuBar = 'ToolHelp' Where Menuid = " & idmenu
                        SQLExecuteSQL(strSQL)
                    End If
                End If
            Next
        End If
        ' The two follow-up routines run only after all inserts, updates and deletions are done,
        ' so they see the final set of menu rows for this sync.
        UpdateSYSAPPMENU_USER()
        UpdateSYSAPPMENU_GROUP()
    End Sub

#End Region
End Class
