<?xml version="1.0"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform" xmlns:w="http://schemas.microsoft.com/office/word/2003/wordml" xmlns:aml="http://schemas.microsoft.com/aml/2001/core" exclude-result-prefixes="w aml">
  <xsl:output method="html" />
  <xsl:param name="sLink" />
  <xsl:param name="sType" />
  <xsl:template match="/">
    <table cellpadding="3">
      <xsl:for-each select="//aml:annotation[@w:type='Word.Comment']">
        <tr>
          <td><xsl:value-of select="@aml:author" /></td>
          <td><xsl:value-of select="@aml:createdate" /></td>
          <td><xsl:value-of select=".//w:t" /></td>
          <td><a target="comment" href="Comment.aspx?Document={$sLink}&amp;Action=edit&amp;ID={@aml:id}&amp;Type={$sType}">edit</a></td>
          <td><a target="comment" href="Comment.aspx?Document={$sLink}&amp;Action=delete&amp;ID={@aml:id}&amp;Type={$sType}">delete</a></td>
        </tr>
      </xsl:for-each>
    </table>
  </xsl:template>
</xsl:stylesheet>
