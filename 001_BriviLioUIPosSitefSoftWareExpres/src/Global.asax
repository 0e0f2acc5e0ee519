<%@ Application Inherits="BriviLio.UI.PosSitefSoftWareExpress.MvcApplication" %>
