/*
 * Lists the available panels and picks the panel for a given type.
 */
using System;

namespace GALRIRIX.Economic.Import
{
	public interface ISelectPanelItem
	{
		PanelItem[] Panels { get; }
		PanelItem SelectPanel(Type type);
	}
}
