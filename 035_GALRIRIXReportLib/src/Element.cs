using System;
using System.Reflection;
using System.Collections;
using System.Xml;

namespace GALRIRIX.ReportLib{ 
	/// <summary>
	/// Базовый класс для всех элементов отчета
	/// </summary>
	public abstract class Element : IElement{
		protected string _name;
		protected string _value="";
		protected string _desc="";
		protected ElementKind _kind;
		protected ArrayList _attrs;
		protected ArrayList _children;
		internal GenerationController Controller;
		
		/// <summary>
		/// Конструктор
		/// </summary>
		public Element(){ _Init(); }
		
		/// <summary>
		/// Конструктор
		/// </summary>
		/// <param name="name">Имя элемента</param>
		public Element(string name){ 
			_name=name; _Init();
		}
		
		/// <summary>
		/// Конструктор
		/// </summary>
		/// <param name="name">Имя элемента</param>
		/// <param name="kind">Тип элемента</param>
		public Element(string name, ElementKind kind){ 
			_name=name; 
			_kind=kind;
			_Init();
		}
		
		/// <summary>
		/// Конструктор
		/// </summary>
		/// <param name="name">Имя элемента</param>
		/// <param name="kind">Тип элемента</param>
		/// <param name="desc">Описание элемента</param>
		public Element(string name, ElementKind kind, string desc){ 
			_name=name; 
			_kind=kind;
			_desc=desc;
			_Init();
		}
		
		public string Name{ get{ return _name; }}
		public string Value{ get{ return _value; } set{ _value=value; }}

		public string Desc{ get{ return _desc; }}
		public ElementKind Kind{ get{ return _kind; } set{ _kind=value; }}

		protected abstract void _Eval(object context);
		
		/// <summary>
		/// Инициализация списка аттрибутов
		/// </summary>
		protected virtual void _Init(){
			_attrs = new ArrayList();
			_children = new ArrayList();
			// Fields marked with ElementAttribute and typed as an IAttribute are created by
			// reflection and registered, so subclasses only declare them.
			foreach (FieldInfo fi in this.GetType().GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public)){
				object[] fiAttrs = fi.GetCustomAttributes(typeof (ElementAttribute), true);
				Type fiAttr = fi.FieldType;
				if(fiAttrs.Length>0 && typeof(IAttribute).IsAssignableFrom(fiAttr)){
					ElementAttribute eAttr = (ElementAttribute) fiAttrs[0];
					IAttribute attr = null;
					// Without a Tag, the (name, value) constructor is used; otherwise (name,
					// value, tag). A type lacking the matching constructor is silently skipped.
					if(eAttr.Tag==System.Type.Missing){
						ConstructorInfo ci = fiAttr.GetConstructor(new Type[] { typeof(string), typeof(object) });
						if(ci!=null) attr = (IAttribute) ci.Invoke(new object[] {eAttr.Name, eAttr.Value});
					} else {
						ConstructorInfo ci = fiAttr.GetConstructor(new Type[] { typeof(string), typeof(object), typeof(object)});
						if(ci!=null) attr = (IAttribute) ci.Invoke(new object[] {eAttr.Name, eAttr.Value, eAttr.Tag});
					}
					if(attr!=null){ 
						fi.SetValue(this, attr);
						this.CreateAttribute(attr);
					}
				}
			}
		}

		/// <summary>
		/// Есть ли атрибуты
		/// </summary>
		/// <returns></returns>
		public bool HasAttributes(){ return _attrs.Count>0; }

		/// <summary>
		/// Добавить атрибут
		/// </summary>
		/// <param name="attr"></param>
		public void CreateAttribute(IAttribute attr){ _attrs.Add(attr); }

		/// <summary>
		/// Добавить атрибут
		/// </summary>
		/// <param name="name">Имя атрибута</param>
		/// <returns></returns>
		public IAttribute CreateAttribute(string name, object tag){ 
			Attribute attr = new Attribute(name, "", tag);
			this.CreateAttribute(attr);
			return attr;
		}
		
		/// <summary>
		/// Получить атрибуты
		/// </summary>
		/// <returns></returns>
		public ICollection GetAttributes(){ return _attrs; }
		
		/// <summary>
		/// Есть ли дочерние узлы
		/// </summary>
		/// <returns></returns>
		public bool HasChildElements(){	return _children.Count>0; }

		/// <summary>
		/// Получить дочерние узлы
		/// </summary>
		/// <returns></returns>
		public ICollection GetChildElements(){	return _children; }

		/// <summary>
		/// Создать дочерний узел
		/// </summary>
		/// <param name="elem"></param>
		public void AppendChild(IElement elem){ _children.Add(elem); elem.Kind=this.Kind; }

		/// <summary>
		/// Выполнение обработки для узла
		/// </summary>
		/// <param name="context">Контекст вычисляемого выражения</param>
		public void Eval(object context){
			// Eval stops early on cancellation both before and after the element's own evaluation.
			if(Controller!=null && Controller.IsInterrupted()) return;
			int childCount = _children.Count;
			_Eval(context);
			// _Eval may add children; the progress total is grown by the difference so the bar
			// stays accurate.
			if( childCount!=_children.Count && Controller!=null) {
				if(Controller.IsInterrupted()) return;
				// Корректировка прогресс-бара, т.к. изначально рассчитывается точное число элементов для обработки,
				// но в дальнейшем, на этапе расчета, число элементов может изменяться
				Controller.UpdateProcess(_children.Count-childCount);
			}
			if(HasChildElements()){
				foreach(IElement child in _children){
					child.Eval(context);
					if(Controller!=null) { 
						if(Controller.IsInterrupted()) return;
						// One progress step per evaluated child, taken after its whole subtree is
						// done.
						Controller.DoStep();
					}
				}
			}
		}

		/// <summary>
		/// Конвертация узла в XmlElement
		/// </summary>
		/// <param name="dom"></param>
		/// <returns></returns>
		public XmlElement ConvertToXmlElement(XmlDocument dom){
			// The XML element name is the lower-cased element name, so names must be valid XML
			// names.
			XmlElement xe = dom.CreateElement(Name.ToLower());
			xe.Attributes.Append(dom.CreateAttribute("value"));
			xe.Attributes["value"].Value=Value;
			xe.Attributes.Append(dom.CreateAttribute("desc"));
			xe.Attributes["desc"].Value=Desc;

			foreach(IAttribute attr in _attrs) xe.AppendChild(attr.ConvertToXmlElement(dom));
			if(HasChildElements()){
				foreach(IElement child in _children) xe.AppendChild(child.ConvertToXmlElement(dom));
			}
			return xe;
		}
	}
}
