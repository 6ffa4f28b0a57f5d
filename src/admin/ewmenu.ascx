<%@ Control Language="VB" %>
<p class="ewMenu"><a href="SocialNetworkadd.aspx">Add Social Network</a> | <a href="AgentsDictionaryadd.aspx">Add Agents Dictionary Entry</a></p>
