' Stands in for the target program's add-on library (DEN21): the company details structure the
' program declares.

Public Class CompanyInfo

    Public Structure udtCompanyInfo
        Public BooksFrom As Date
        Public BooksFrom_Roman As Date
        Public FYBegin As Date
        Public NepaliCompany As Boolean
    End Structure

End Class
