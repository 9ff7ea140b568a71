using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

namespace GALRIRIX.GARTARO.Search
{
    public class WPFParentFinder
    {
        /// <summary>Обходит родителей указанного UI элемента
        /// до тех пор, пока не найден элемент указанного типа</summary>
        /// <typeparam name="T">Искомый тип родительского элемента</typeparam>
        /// <param name="child">Дочерний UI элемент, родителей которого нужно обойти</param>
        /// <returns>Родительский UI элемент указанного типа, если таковой найден; иначе - NULL</returns>
        public static T TryFindParent<T>(DependencyObject child) where T : DependencyObject
        {
            // Recursion ends at the visual root, where GetParent returns null; a child that is not
            // a Visual or Visual3D makes GetParent throw.
            DependencyObject parentObject = VisualTreeHelper.GetParent(child);
            if (null == parentObject) return null;
            
            T parent = parentObject as T;
            if (null != parent)
            {
                return parent;
            }
            else
            {
                // One call per ancestor level, so the recursion depth equals the distance to the
                // match or the root.
                return TryFindParent<T>(parentObject);
            }
        }
        /// <summary>Ищет в дочернем дереве UI элементов компонент указанного типа</summary>
        /// <typeparam name="T">Искомый тип</typeparam>
        /// <param name="parent">UI элемент, дочернее дерево которого следует просмотреть</param>
        /// <returns>Экземпляр указанного компонента, если таковой найден; иначе - NULL</returns>
        public static T TryFindFirstChild<T>(DependencyObject parent) where T : DependencyObject
        {
            // Breadth-first per level: all direct children are checked before descending, so the
            // shallowest match under each parent wins over a deeper one in an earlier branch.
            ArrayList childList = new ArrayList();
            // The child count is re-read each pass; the tree must not change during the walk.
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var obj = VisualTreeHelper.GetChild(parent, i);
                childList.Add(obj);

                var item = obj as T;
                if (item != null) return item;
            }

            foreach (DependencyObject obj in childList)
            {
                var e = TryFindFirstChild<T>(obj);
                if (e != null) return e;
            }

            return null;
        }

        /// <summary>
        /// Returns every match in the subtree, not only the first; an empty list, never null, when
        /// none are found.
        /// </summary>
        public static List<T> TryFindChildren<T>(DependencyObject parent) where T : DependencyObject
        {
            List<T> listItem = new List<T>();
            ArrayList childList = new ArrayList();
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                // Получаем очередной дочерний объект
                DependencyObject obj = VisualTreeHelper.GetChild(parent, i);
                childList.Add(obj);

                // А теперь вычисляем, не является ли текущий дочерний объект тем,
                // который нам нужно найти
                if (obj is T) listItem.Add(obj as T);
            }
            // Осталось сделать последнее: пролистать каждый из дочерних объектов к поиск
            // объекта нужной нам разновидности имея вызов себя
            foreach (DependencyObject obj in childList)
            {
                var items = TryFindChildren<T>(obj);
                // Matches nested inside an earlier match are still collected, since the search
                // descends into every child.
                listItem.AddRange(items);
            }
            return listItem;
        }
    }
}
