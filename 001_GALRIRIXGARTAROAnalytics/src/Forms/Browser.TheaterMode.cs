namespace GALRIRIX.GARTARO.Analytics.Forms
{
    public partial class Browser
    {
        /// <summary>
        /// Режим театра (полный экран) страница включает сама; окно программы остается как есть,
        /// событие только записывается в лог.
        /// </summary>
        private void OnTheaterMode(bool theaterMode)
        {
            log.DebugFormat("OnTheaterMode: {0}", theaterMode);
        }
    }
}
