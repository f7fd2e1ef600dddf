/*
 * Builds XML text by appending fragments to one StringBuilder, so the order of calls decides the
 * structure of the document. A start tag is written in pieces: OpenElement writes "<name" and
 * leaves it open, and each Attribute call adds one name="value" line. The tag is then finished in
 * one of two ways: CloseAttribute ends it with ">" so child content can follow, or CloseElement()
 * or a CloseElement overload with a name and value ends it with "/>". Nothing checks nesting or
 * matching names. Numbers are formatted with the invariant culture, and Output returns everything
 * appended so far.
 */
using System;
using System.Text;
using System.Globalization;

namespace WelnoVex.Flightsim.Common
{
	public class XmlCode
	{
		/// <summary>
		/// Passing true starts the text with an XML declaration that names ISO-8859-1. Passing
		/// false leaves the builder empty, as the parameterless constructor does.
		/// </summary>
		public XmlCode(bool addVersion)
		{
			
			if (addVersion) output.Append("<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>\r\n");
		}
		#region Declarations
		/// <summary>
		/// Every method writes into this one accumulator, and text is only appended, never removed.
		/// </summary>
		private StringBuilder output=new StringBuilder();
		#endregion

		public XmlCode()
		{
		
		}



		#region General Methods

		/// <summary>
		/// The tag is left without "&gt;" so that the following Attribute, CloseAttribute or
		/// CloseElement calls can complete it.
		/// </summary>
		public void  OpenElement(string name)
		{
			output.Append(string.Format("<{0}\r\n",name));
		}

		public void EmptyElement( string name)
		{
			output.Append(string.Format("<{0}/>\r\n",name));
		}
		/// <summary>
		/// Writes the end tag for an element whose start tag was finished by CloseAttribute.
		/// </summary>
		public void  CloseElement(string name)
		{
			output.Append("</"+name+">\r\n");
		}

		/// <summary>
		/// Writes a final attribute and self-closes the start tag, so no CloseElement(name) is
		/// needed afterwards.
		/// </summary>
		public void CloseElement(string name, string value)
		{
			output.Append(name+"=\""+value+"\"/>\r\n");
		}
		public void CloseElement()
		{
			output.Append("/>\r\n");
		}
		
		public void CloseElement(string name, double value)
		{
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		public void CloseElement(string name, double value,string format)
		{
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		public void CloseElement(string name, float value)
		{
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		public void CloseElement(string name, float value,string format)
		{
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		public void CloseElement(string name, int value)
		{
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		public void CloseElement(string name, int value,string format)
		{
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"/>\r\n");
		}
		/// <summary>
		/// Booleans become TRUE or FALSE, because bool.ToString gives True or False and ToUpper
		/// capitalises it.
		/// </summary>
		public void CloseElement(string name, bool value)
		{
			output.Append(name+"=\""+value.ToString().ToUpper()+"\"/>\r\n");
		}
		/// <summary>
		/// With optional set, a null or empty value or the text NOT_SET writes nothing; otherwise
		/// the value is written exactly as given.
		/// </summary>
		public void Attribute(string name, string value,bool optional = false)
		{
			if (optional) if ((value==null)||(value.Length==0)) return;
			if (optional & value=="NOT_SET") return;
			output.Append(name+"=\""+value+"\"\r\n");
		}

		/// <summary>
		/// With optional set, a value of exactly zero is skipped. The format applies with invariant
		/// rules, so 3.14159 with "0.00" gives "3.14".
		/// </summary>
		public void Attribute(string name, double value,string format,bool optional = false)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}

		public void Attribute(string name, double value, bool optional = false)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}
		public void Attribute(string name, float value,string format,bool optional)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}
		public void Attribute(string name, float value, bool optional = false)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}
		public void Attribute(string name, int value,string format,bool optional)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}
		public void Attribute(string name, int value, bool optional = false)
		{
			if (optional) if (value==0) return;
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\"\r\n");
		}					   
		public void Attribute(string name, bool value, bool optional)
		{
			output.Append(name+"=\""+value.ToString().ToUpper()+"\"\r\n");
		}
		/// <summary>
		/// Writes a final attribute and ends the start tag with "&gt;", so children may follow and
		/// a later CloseElement(name) must close the element.
		/// </summary>
		public void CloseAttribute(string name, string value)
		{
			output.Append(name+"=\""+value+"\">\r\n");
		}
		public void CloseAttribute()
		{
			output.Append(">\r\n");
		}
		
		public void CloseAttribute(string name, double value)
		{
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, double value,string format)
		{
			output.Append(name+"=\""+value.ToString(format, NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, float value)
		{
			output.Append(name+"=\""+value.ToString(NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, float value,string format)
		{
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, int value)
		{
			output.Append(name+"=\""+value.ToString( NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, int value,string format)
		{
			output.Append(name+"=\""+value.ToString(format,NumberFormatInfo.InvariantInfo)+"\">\r\n");
		}
		public void CloseAttribute(string name, bool value)
		{
			output.Append(name+"=\""+value.ToString().ToUpper()+"\">\r\n");
		}
		
		/// <summary>
		/// The comment text is inserted as given, between spaces inside the comment markers.
		/// </summary>
		public void Comment(string value)
		{
			output.Append("<!-- "+value+" -->\r\n");
		}
		
		/// <summary>
		/// Appends raw text, such as another XmlCode's Output, followed by a line break; an empty
		/// string still adds one blank line.
		/// </summary>
		public void Include(string include)
		{
			output.Append(include+"\r\n");
		}

		

		#endregion


		#region Properties
		/// <summary>
		/// Builds a new string from the accumulated text on each read; reading does not clear the
		/// builder.
		/// </summary>
		public string Output
		{
			get{return output.ToString();}
		}
		#endregion
	}
}
