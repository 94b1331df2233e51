Imports Foxtable
Imports Foxtable.Design
Partial Public Module UserCode

    ' 在这里添加模块级代码和常数

    '发布时，需要将本程序集和公共设置程序集一起发布
End Module
