// Stand-in for Mvp.Xml.XInclude.XIncludingReader (the Mvp.Xml library is not to be had): an
// XmlReader that hands on the source document with its W3C XInclude elements replaced by what
// they point to (parse="xml" or "text", an optional xpointer(...) path or bare id, xi:fallback,
// nested includes resolved against the including file). Built over System.Xml.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

namespace Mvp.Xml.XInclude
{
	public class XIncludingReader : XmlReader
	{
		private static readonly string[] XIncludeNamespaces = { "http://www.w3.org/2001/XInclude", "http://www.w3.org/2003/XInclude" };
		private readonly XmlResolver _resolver = new XmlUrlResolver();
		private readonly XmlReader _reader;

		public XIncludingReader(string url) : this(new XmlTextReader(url)) { }

		/// <summary>
		/// The whole document is loaded and every include is expanded here, before the first Read,
		/// so an include that fails and has no fallback throws from the constructor; Mvp.Xml's
		/// reader is a streaming reader that expands each include as Read reaches it.
		/// </summary>
		public XIncludingReader(XmlReader reader)
		{
			XmlDocument doc = new XmlDocument();
			doc.PreserveWhitespace = true;
			doc.Load(reader);
			Uri baseUri = reader.BaseURI.Length > 0 ? new Uri(reader.BaseURI) : new Uri(Path.GetFullPath(".") + Path.DirectorySeparatorChar);
			Expand(doc.DocumentElement, baseUri, new Stack<Uri>());
			reader.Close();
			_reader = new XmlNodeReader(doc);
		}

		private static bool IsXInclude(XmlNode node, string localName)
		{
			return node.NodeType == XmlNodeType.Element && node.LocalName == localName && Array.IndexOf(XIncludeNamespaces, node.NamespaceURI) >= 0;
		}

		private void Expand(XmlNode parent, Uri baseUri, Stack<Uri> including)
		{
			foreach (XmlNode child in new List<XmlNode>(EnumerateChildren(parent)))
			{
				if (IsXInclude(child, "include"))
				{
					foreach (XmlNode node in Include((XmlElement)child, baseUri, including))
						parent.InsertBefore(node, child);
					parent.RemoveChild(child);
				}
				else if (child.NodeType == XmlNodeType.Element)
					Expand(child, baseUri, including);
			}
		}

		private static IEnumerable<XmlNode> EnumerateChildren(XmlNode parent)
		{
			foreach (XmlNode child in parent.ChildNodes) yield return child;
		}

		private List<XmlNode> Include(XmlElement include, Uri baseUri, Stack<Uri> including)
		{
			XmlDocument owner = include.OwnerDocument;
			List<XmlNode> result = new List<XmlNode>();
			try
			{
				Uri href = new Uri(baseUri, include.GetAttribute("href"));
				if (including.Contains(href)) throw new InvalidOperationException("Inclusion loop on " + href);
				if (include.GetAttribute("parse") == "text")
				{
					string encoding = include.GetAttribute("encoding");
					using (Stream s = (Stream)_resolver.GetEntity(href, null, typeof(Stream)))
					using (StreamReader text = new StreamReader(s, encoding.Length > 0 ? Encoding.GetEncoding(encoding) : Encoding.UTF8))
						result.Add(owner.CreateTextNode(text.ReadToEnd()));
					return result;
				}
				XmlDocument included = new XmlDocument();
				included.PreserveWhitespace = true;
				using (XmlTextReader r = new XmlTextReader(href.AbsoluteUri, (Stream)_resolver.GetEntity(href, null, typeof(Stream))))
				{
					r.XmlResolver = null;
					included.Load(r);
				}
				including.Push(href);
				Expand(included.DocumentElement, href, including);
				including.Pop();
				foreach (XmlNode node in Select(included, include.GetAttribute("xpointer")))
					result.Add(owner.ImportNode(node, true));
			}
			catch (Exception ex)
			{
				XmlElement fallback = null;
				foreach (XmlNode child in include.ChildNodes)
					if (IsXInclude(child, "fallback")) fallback = (XmlElement)child;
				if (fallback == null) throw new XmlException("XInclude failed for '" + include.GetAttribute("href") + "'", ex);
				Expand(fallback, baseUri, including);
				result.Clear();
				foreach (XmlNode node in fallback.ChildNodes) result.Add(node.CloneNode(true));
			}
			return result;
		}

		private static IEnumerable<XmlNode> Select(XmlDocument doc, string xpointer)
		{
			if (xpointer.Length == 0) return new XmlNode[] { doc.DocumentElement };
			List<XmlNode> nodes = new List<XmlNode>();
			if (xpointer.StartsWith("xpointer(") && xpointer.EndsWith(")"))
				foreach (XmlNode node in doc.SelectNodes(xpointer.Substring(9, xpointer.Length - 10))) nodes.Add(node);
			else
				foreach (XmlNode node in doc.SelectNodes("//*[@id='" + xpointer + "']")) nodes.Add(node);
			if (nodes.Count == 0) throw new XmlException("XPointer '" + xpointer + "' points at nothing");
			return nodes;
		}

		public override int AttributeCount { get { return _reader.AttributeCount; } }
		public override string BaseURI { get { return _reader.BaseURI; } }
		public override int Depth { get { return _reader.Depth; } }
		public override bool EOF { get { return _reader.EOF; } }
		public override bool IsEmptyElement { get { return _reader.IsEmptyElement; } }
		public override string LocalName { get { return _reader.LocalName; } }
		public override string NamespaceURI { get { return _reader.NamespaceURI; } }
		public override XmlNameTable NameTable { get { return _reader.NameTable; } }
		public override XmlNodeType NodeType { get { return _reader.NodeType; } }
		public override string Prefix { get { return _reader.Prefix; } }
		public override ReadState ReadState { get { return _reader.ReadState; } }
		public override string Value { get { return _reader.Value; } }
		public override string GetAttribute(int i) { return _reader.GetAttribute(i); }
		public override string GetAttribute(string name) { return _reader.GetAttribute(name); }
		public override string GetAttribute(string name, string namespaceURI) { return _reader.GetAttribute(name, namespaceURI); }
		public override string LookupNamespace(string prefix) { return _reader.LookupNamespace(prefix); }
		public override bool MoveToAttribute(string name) { return _reader.MoveToAttribute(name); }
		public override bool MoveToAttribute(string name, string ns) { return _reader.MoveToAttribute(name, ns); }
		public override bool MoveToElement() { return _reader.MoveToElement(); }
		public override bool MoveToFirstAttribute() { return _reader.MoveToFirstAttribute(); }
		public override bool MoveToNextAttribute() { return _reader.MoveToNextAttribute(); }
		public override bool Read() { return _reader.Read(); }
		public override bool ReadAttributeValue() { return _reader.ReadAttributeValue(); }
		public override void ResolveEntity() { _reader.ResolveEntity(); }
		public override void Close() { _reader.Close(); }
	}
}
