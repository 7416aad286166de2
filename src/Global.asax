<%-- The application class is ASP.global_asax in App.dll. Mono compiles no Visual Basic at run time, so the empty subclass it makes from this file is C#. --%>
<%@ Application Inherits="ASP.global_asax" Language="C#" ClassName="SiteApplication" %>
