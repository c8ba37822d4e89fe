<%@ Page Language="C#" Inherits="AgentWeb.Upload" %>
