' Reacts to a double-click on a reminder row by opening the 日常管理 form and setting its fwFilter and
' fwListStyle controls from the row's 提醒项目 text. The form is opened first, so the controls are set
' on the open form. Option Compare Text makes the Select Case matching ignore case.
Option Compare Text
Imports Foxtable

Public Module UserCode
    Public Sub DoubleClick(ByVal e As Foxtable.RowColEventArgs)
    '加载日常管理窗体
        Forms("日常管理").Open(Int32.MaxValue,int32.MaxValue)
        Select e.Row("提醒项目")
            Case "欠费房屋"
                Forms("日常管理").Controls("fwFilter").Value="欠费" '加载的时候筛选欠费房屋
                Forms("日常管理").Controls("fwListStyle").Value="图标" '加载的时候显示图标
                return
            Case "待进账房屋"
                Forms("日常管理").Controls("fwFilter").Value="待进账" '加载的时候筛选待进账房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            Case "标记房屋"
                Forms("日常管理").Controls("fwFilter").Value="已标记" '加载的时候筛选已标记的房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            Case "已租房屋"
                Forms("日常管理").Controls("fwFilter").Value="已租" '加载的时候筛选已租房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            Case "未租房屋"
                Forms("日常管理").Controls("fwFilter").Value="未租" '加载的时候筛选未租房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            Case "全部房屋"
                Forms("日常管理").Controls("fwFilter").Value="全部" '加载的时候筛选所有房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            Case "合同到期房屋"
                Forms("日常管理").Controls("fwFilter").Value="已到期" '加载的时候筛选到期房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="图标"
                return
            ' Only this case shows 列表 instead of 图标, listing all houses with the same 全部 filter.
            Case "房屋总面积"
                Forms("日常管理").Controls("fwFilter").Value="全部" '加载的时候筛选所有房屋信息
                Forms("日常管理").Controls("fwListStyle").Value="列表"
                return
        End Select
    End Sub
    
End Module
