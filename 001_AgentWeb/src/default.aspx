<%@ Page Language="C#" Inherits="AgentWeb._Default" %>
