<%@ Application Inherits="AgentWeb.Global" Language="C#" %>
