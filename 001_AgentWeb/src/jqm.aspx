<%@ Page Language="C#" Inherits="AgentWeb.PrintAgentPage" %>
