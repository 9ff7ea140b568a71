/*
 * Builds an Xceed SmartUI toolbar from an array of Action descriptions and keeps its buttons in
 * step with a view's controller. SetUpToolBar creates one item per action, recursing into
 * sub-actions for menus and combos. It stores the Action in each item's Tag, stores the view in
 * the toolbar's Tag, and routes every click to Item_Click. Item_Click sends the action's command
 * to the view's controller and then refreshes Enabled and Checked through the two
 * ChangeEnabledAndChecked overloads. Item_StateChanged runs the same refresh when the view's state
 * raises the "CurrentItemChanged_ToolBar" key.
 */
namespace GALRIRIX.Common.UI.Helpers
{
	using System;

	using GALRIRIX.Common.UI.Base;
	using Xceed.SmartUI;
	using Xceed.SmartUI.Controls.ToolBar;
	using Xceed.SmartUI.Controls.MenuBar;
	using Action = GALRIRIX.Common.UI.Base.Action;

	/// <summary>
	/// Summary description for ToolBarHelper.
	/// </summary>
	/// <remarks>
	/// @fileInfo.created = "25.02.2005";
	/// @fileInfo.tested = "Нет";
	/// @fileInfo.state = "Release";
	/// </remarks>
	public class ToolBarHelper
	{        
		private ToolBarHelper()
		{
		}

		/// <summary>
		/// Построить кнопочную панель по списку действий.
		/// </summary>
		/// <param name="toolBar">Кнопочная панель,которую нужно построить.</param>
		/// <param name="actions">Список действий согласно которым будит построена кнопочная панелть.</param>
		/// <param name="view">View родитель по которому связываются действия и комманды.</param>
		public static void SetUpToolBar(SmartToolBar toolBar,Action[] actions,IView view,Type imageResurces)
		{			
			StyleHelper.ApplyStyleHooks(toolBar);			
			// Item_Click finds the view through the parent control's Tag, so without this
			// assignment every click returns before running a command.
			toolBar.Tag=view;

			// The cast requires view.State to be a BaseState; any other IState throws
			// InvalidCastException here before any item is built.
			BaseState state = (BaseState)view.State;
			// The handler is static and holds no toolbar reference; it gets the toolbar from the
			// event's Args instead.
			state.StateChanged+=new StateChangedEventHandler(Item_StateChanged);
			
			SmartItem item;
            foreach(var action in actions){
				#region Create SmartItem
				// Resetting to null means an ActionType not listed in the switch produces no item
				// and is skipped by the null check below. For example, actions [Default, Empty,
				// Menu with two Default sub-actions] yield a Tool, a SeparatorTool and a MenuTool
				// holding two MenuItem objects.
				item = null;
				switch(action.ActionType){
					case ActionTypes.Empty:
						item = new SeparatorTool();						
						item.Tag = action;																
						break;
					case ActionTypes.Default:
						item = new Tool();						
						item.Tag = action;
						// The command string doubles as the item's Key, so duplicate commands give
						// items with the same key.
						item.Key = action.Command;
						item.ToolTipText = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						item.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
					case ActionTypes.Checked:
						// Checked actions must become CheckTool at toolbar level, because the
						// refresh casts toolbar items of this type to CheckTool.
						item = new CheckTool();
						item.Tag = action;
						item.Key = action.Command;
						item.ToolTipText = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						item.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
					case ActionTypes.Menu:
						item = new MenuTool();
						item.Tag = action;
						item.Key = action.Command;
						item.ToolTipText = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						item.Click+=new SmartItemClickEventHandler(Item_Click);

						// Sub-actions go through CreateMenuItems, which maps them to menu item
						// types rather than tool types.
						CreateMenuItems(item,action.PrSubAction,imageResurces);
						break;
					case ActionTypes.MixedTool:
						item = new MixedTool();
						item.Tag = action;
						item.Key = action.Command;
						item.ToolTipText = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						item.Click+=new SmartItemClickEventHandler(Item_Click);
						
						CreateMenuItems(item,action.PrSubAction,imageResurces);
						break;
					case ActionTypes.TextBox:
						item = new TextBoxTool();
						item.Tag = action;
						item.Key = action.Command;
						item.Text = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						item.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
					case ActionTypes.ComboBox:
						item = new ComboBoxTool();
						item.Tag = action;
						item.Key = action.Command;
						item.Text = action.Title;				
						item.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						// Combo boxes are sized by the layout rather than by a fixed width.
						item.FitWidthToLayout=true;
						item.FitHeightToLayout=true;						
						item.Click+=new SmartItemClickEventHandler(Item_Click);
						// Only Default sub-actions become combo entries; CreateComboItems ignores
						// every other type.
						CreateComboItems(item,action.PrSubAction);
						break;
				}
				#endregion

				#region Add Item
				if(item!=null){
					toolBar.Items.Add(item);										
				}
				#endregion
			}
		}

		/// <summary>
		/// Обработчик события "нажатие" на элемента кнопочной панели.
		/// </summary>
		/// <param name="sender">Элемента кнопочной панели.</param>
		/// <param name="e">Параметры событи.я</param>
		private static void Item_Click(object sender, SmartItemClickEventArgs e)
		{
			#region Execute command
			// If the parent control's Tag is not an IView, the click is ignored and no refresh
			// happens.
			IView view =e.Item.ParentSmartControl.Tag as IView;
			if(view==null)
				return;

			// The Tag is an Action for every item this class creates, so the cast holds for them;
			// items built elsewhere with another Tag would throw here.
			view.Controller.DoCommand(((Action)e.Item.Tag).Command);
			#endregion

			#region Change Enabled And Checked Property
			// This refreshes the items under the clicked item's parent; an item placed directly
			// on the toolbar refreshes the whole toolbar.
			if(e.Item!=null && e.Item.ParentItem==null)
				ChangeEnabledAndChecked(e.Item.ParentSmartControl as SmartToolBar,view);
			else if(e.Item!=null)
				ChangeEnabledAndChecked(e.Item.ParentItem,view);			
			#endregion						
		}

		/// <summary>
		/// Обработчик события "изменении состояния" View.
		/// </summary>
		/// <param name="sender">Состояние View.</param>
		/// <param name="e">Параметры события.</param>
		private static void Item_StateChanged(object sender,StateChangedEventArgs e)
		{
			// State changes under any other key are ignored, so only this key triggers a toolbar
			// refresh.
			if(e.Key!="CurrentItemChanged_ToolBar")
				return;

			IState state = sender as IState;
			SmartToolBar toolBar =e.Args as SmartToolBar;

			// The sender must be an IState and Args a SmartToolBar; a null toolbar is tolerated
			// because the overload returns early.
			ChangeEnabledAndChecked(toolBar,state.View);
		}	
		
		/// <summary>
		/// Поставить активность кнопкам в ToolBar-е.
		/// </summary>
		/// <param name="toolBar">Панель кнопок.</param>
		public static void ChangeEnabledAndChecked(SmartToolBar toolBar,IView view)
		{
			#region Verify params
			// A null toolbar is tolerated, which covers a click on a top-level item whose parent
			// control is not a SmartToolBar.
			if(toolBar==null)
				return;
			#endregion
      
			// Only items whose Tag is an Action are updated; any child items are handed to the
			// SmartItem overload.
			foreach(SmartItem item in toolBar.Items){								
				#region Change Enabled and Checked Property by current View
				if(item.Tag is Action){
					item.Enabled = view.Controller.EnabledCommand((item.Tag as Action).Command);
					// The cast to CheckTool matches what SetUpToolBar creates for Checked actions
					// at toolbar level.
					if((item.Tag as Action).ActionType==ActionTypes.Checked)
						(item as CheckTool).Checked = view.Controller.CheckedCommand((item.Tag as Action).Command);										
				}
				#endregion

				#region Work with subitems
				// Menus, mixed tools and combos carry child items, so their children are refreshed
				// too.
				if(item.Items.Count>0)
					ChangeEnabledAndChecked(item,view);
				#endregion
			}
		}

		/// <summary>
		/// Поставить активность кнопкам в ToolBar-e который задан в виде подменю.
		/// </summary>
		/// <param name="toolBar">Панель кнопок.</param>
		public static void ChangeEnabledAndChecked(SmartItem item,IView view)
		{
			#region Verify params
			if(item==null)
				return;
			#endregion
      
			// Walks the children of one item and recurses to any depth, so nested popup menus are
			// refreshed as well.
			foreach(SmartItem itm in item.Items){				
				#region Change Enabled and Checked Property by current View
				if(itm.Tag is Action){
					itm.Enabled = view.Controller.EnabledCommand((itm.Tag as Action).Command);
					// Within menus, Checked actions are created as CheckMenuItem, which is why
					// this overload casts to that type rather than CheckTool.
					if((itm.Tag as Action).ActionType==ActionTypes.Checked)					
						(itm as CheckMenuItem).Checked = view.Controller.CheckedCommand((itm.Tag as Action).Command);
				}
				#endregion

				#region Work with subitems
				if(itm.Items.Count>0)
					ChangeEnabledAndChecked(itm,view);
				#endregion
			}			
		}

		/// <summary>
		/// Создать элементы подменю.
		/// </summary>
		/// <param name="item">Родительский элемент для подменю.</param>
		/// <param name="actions">Действия, продставляющие подменю.</param>
		private static void CreateMenuItems(SmartItem item,Action[] actions,Type imageResurces)
		{					
			#region Create Menu Items
			SmartItem menuItem;
			// The caller passes the action's PrSubAction, and a foreach over a null array throws
			// NullReferenceException.
			foreach(Action action in actions){
				menuItem = null;
				switch(action.ActionType){
					case ActionTypes.Empty:
						menuItem = new SeparatorMenuItem();
						menuItem.Tag = action;												
						break;
					case ActionTypes.Default:						
						// The title serves as both the visible text and the tooltip; menu items
						// get no Key, so lookup by command key finds only top-level tools.
						menuItem = new MenuItem(action.Title);
						menuItem.Tag = action;												
						menuItem.ToolTipText = action.Title;				
						menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						menuItem.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
					case ActionTypes.Checked:						
						menuItem = new CheckMenuItem(action.Title);
						menuItem.Tag = action;
						menuItem.ToolTipText = action.Title;				
						menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						menuItem.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
					case ActionTypes.Menu:						
						menuItem = new PopupMenuItem(action.Title);
						menuItem.Tag = action;
						menuItem.ToolTipText = action.Title;				
						menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						menuItem.Click+=new SmartItemClickEventHandler(Item_Click);

						// Nested Menu actions recurse, so popup menus can be any number of levels
						// deep.
						CreateMenuItems(menuItem,action.PrSubAction,imageResurces);
						break;
					case ActionTypes.MixedTool:						
						// A MixedTool inside a menu is created as a plain Tool, which then
						// receives its own sub-items.
						menuItem = new Tool(action.Title);
						menuItem.Tag = action;
						menuItem.ToolTipText = action.Title;				
						menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces,action.ImageName);
						menuItem.Click+=new SmartItemClickEventHandler(Item_Click);
						
						CreateMenuItems(menuItem,action.PrSubAction,imageResurces);
						break;
				}
                                
				// Action types outside the switch, such as TextBox or ComboBox inside a menu, are
				// dropped here.
				if(menuItem!=null){
					item.Items.Add(menuItem);
				}
			}
			#endregion
		}

		/// <summary>
		/// Создать элементы Combo.
		/// </summary>
		/// <param name="item">Родительский элемент для Combo.</param>
		/// <param name="actions">Действия, продставляющие подменю.</param>
		private static void CreateComboItems(SmartItem item,Action[] actions)
		{					
			#region Create Combo Items
			ComboBoxItem comboItem;
			foreach(Action action in actions){
				comboItem = null;
				switch(action.ActionType){
					case ActionTypes.Default:						
						// Combo entries keep their Action in Tag and get the command as Key, so
						// Item_Click runs the entry's own command.
						comboItem = new ComboBoxItem(action.Title);
						comboItem.Tag = action;
						comboItem.Key = action.Command;
						comboItem.ToolTipText = action.Title;
						comboItem.Click+=new SmartItemClickEventHandler(Item_Click);
						break;
				}
                                
				if(comboItem!=null){
					item.Items.Add(comboItem);
				}
			}
			#endregion
		}
	}
}
