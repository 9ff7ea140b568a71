using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GALRIRIX.Common {
	/// <summary>
	/// A class that handles screen capturing of windows and the entire display surface.
	/// Use: Image img = ScreenCapture.CaptureWindow(myForm.Handle)
	/// </summary>
	#region ScreenCapture class
	public class ScreenCapture{

		#region Win32 api's

		/// <summary>
		/// The structure that defines the coordinates of the upper-left
		/// and lower-right corners of a rectangle.
		/// </summary>
		#region RECT struct
		[StructLayout(LayoutKind.Sequential)]
		private struct RECT {
			/// <summary>
			/// The x-coordinate of the upper-left corner of the rectangle.
			/// </summary>
			public int Left;
			/// <summary>
			/// The y-coordinate of the upper-left corner of the rectangle.
			/// </summary>
			public int Top;
			/// <summary>
			/// The x-coordinate of the lower-right corner of the rectangle.
			/// </summary>
			public int Right;
			/// <summary>
			/// The y-coordinate of the lower-right corner of the rectangle.
			/// </summary>
			public int Bottom;
		}
		#endregion //RECT struct

		/// <summary>
		/// The GetDesktopWindow function returns a handle of the desktop window.
		/// The desktop window covers the entire screen. The desktop window is
		/// the area on top of which other windows are painted.
		/// </summary>
		#region GetDesktopWindow()
		/// <summary>
		/// The GetDesktopWindow function returns a handle of the desktop window.
		/// </summary>
		[DllImport("user32.dll", EntryPoint = "GetDesktopWindow")]
		private static extern IntPtr GetDesktopWindow();
		#endregion //GetDesktopWindow()

		/// <summary>
		/// The GetWindowDC function retrieves the device context (DC) for the entire
		/// window, including title bar, menus, and scroll bars. A window device context
		/// permits painting anywhere in a window, because the origin of the device context
		/// is the upper-left corner of the window instead of the client area.
		/// </summary>
		/// <remarks>
		/// GetWindowDC assigns default attributes to the window device context each time
		/// it retrieves the device context. Previous attributes are lost.
		/// </remarks>
		#region GetWindowDC()
		/// <summary>
		/// The GetWindowDC function retrieves the device context (DC) for the entire
		/// window, including title bar, menus, and scroll bars.
		/// </summary>
		/// <param name="hWnd">Handle to the window with a device context that is to be retrieved.
		/// If this value is NULL, GetWindowDC retrieves the device context for the entire screen.</param>
		/// <returns>If the function succeeds, the return value is the handle to a device
		/// context for the specified window's entire surface.</returns>
		[DllImport("user32.dll", EntryPoint = "GetWindowDC")]
		private static extern IntPtr GetWindowDC(IntPtr hWnd);
		#endregion //GetWindowDC()

		/// <summary>
		/// The ReleaseDC function releases a device context (DC), freeing it for use
		/// by other applications. The effect of the ReleaseDC function depends on the
		/// type of device context.
		/// </summary>
		/// <remarks>
		/// The application must call the ReleaseDC function for each call to the GetWindowDC
		/// function and for each call to the GetDC function that retrieves a common device context.
		/// </remarks>
		#region ReleaseDC()
		/// <summary>
		/// The ReleaseDC function releases a device context (DC), freeing it for use
		/// by other applications.
		/// </summary>
		/// <param name="hWnd">Handle to the window whose device context is to be released.</param>
		/// <param name="hDC">Handle to the device context to be released.</param>
		/// <returns>The return value indicates whether the device context is released. If
		/// the device context is released, the return value is 1. If the device context is
		/// not released, the return value is zero.</returns>
		[DllImport("user32.dll", EntryPoint = "ReleaseDC")]
		private static extern IntPtr ReleaseDC(IntPtr hWnd, IntPtr hDC);
		#endregion //ReleaseDC()

		/// <summary>
		/// The GetWindowRect function retrieves the dimensions of the
		/// bounding rectangle of the specified window. The dimensions are given
		/// in screen coordinates that are relative to the upper-left corner
		/// of the screen.
		/// </summary>
		#region GetWindowRect()
		/// <summary>
		/// The GetWindowRect function retrieves the dimensions of the
		/// bounding rectangle of the specified window.
		/// </summary>
		/// <param name="hWnd">Handle to the window.</param>
		/// <param name="rect">Specifies a RECT structure that receives the
		/// screen coordinates of the upper-left and lower-right corners of the window.</param>
		/// <returns>If the function succeeds, the return value is nonzero.
		/// If the function fails, the return value is zero.</returns>
		[DllImport("user32.dll", EntryPoint = "GetWindowRect")]
		private static extern IntPtr GetWindowRect(IntPtr hWnd, ref RECT rect);
		#endregion //GetWindowRect()

		/// <summary>
		/// The BitBlt function performs a bit-block transfer of the color data corresponding to
		/// a rectangle of pixels from the specified source device context into a destination device context.
		/// </summary>
		#region BitBlt()
		/// <summary>
		/// The BitBlt function performs a bit-block transfer of the color data corresponding to
		/// a rectangle of pixels from the specified source device context into a destination device context.
		/// </summary>
		/// <param name="hObject">Handle to the destination device context.</param>
		/// <param name="nXDest">The leftmost x-coordinate of the destination rectangle (in pixels).</param>
		/// <param name="nYDest">The topmost y-coordinate of the destination rectangle (in pixels).</param>
		/// <param name="nWidth">The width of the source and destination rectangles (in pixels).</param>
		/// <param name="nHeight">The height of the source and the destination rectangles (in pixels).</param>
		/// <param name="hObjectSource">Handle to the source device context.</param>
		/// <param name="nXSrc">The leftmost x-coordinate of the source rectangle (in pixels).</param>
		/// <param name="nYSrc">The topmost y-coordinate of the source rectangle (in pixels).</param>
		/// <param name="dwRop">A raster-operation code. These codes define how the color data for the
		/// source rectangle is to be combined with the color data for the destination
		/// rectangle to achieve the final color.</param>
		/// <returns>If the function succeeds, the return value is nonzero. If the function fails, the return value is zero.</returns>
		[DllImport("gdi32.dll", EntryPoint = "BitBlt")]
		private static extern bool BitBlt(IntPtr hObject, int nXDest, int nYDest, 
						int nWidth, int nHeight, IntPtr hObjectSource, 
						int nXSrc, int nYSrc, int dwRop);
		#endregion //BitBlt()

		/// <summary>
		/// The CreateCompatibleBitmap function creates a bitmap compatible with the device that is
		/// associated with the specified device context.
		/// </summary>
		/// <remarks>
		/// The memory device context is a memory representation of a drawing surface. The system
		/// selects into the device context a monochrome bitmap with a width and height of 1. The monochrome colors
		/// are white for the background and black for the foreground.
		///
		/// A color bitmap cannot be selected into a memory device context. Therefore, when a color bitmap
		/// is created by using the CreateCompatibleBitmap function, the color format of the device associated
		/// with the device context is used.
		///
		/// An application can determine whether a device supports color by calling the GetDeviceCaps function.
		///
		/// When a memory device context is created, it initially selects a 1- by 1-pixel, monochrome stock bitmap.
		/// Before using the device context in a drawing operation, use the CreateCompatibleBitmap function to create
		/// a color bitmap of the correct width and height, and then use the SelectObject function to select
		/// it into the device context.
		/// </remarks>
		#region CreateCompatibleBitmap()
		/// <summary>
		/// The CreateCompatibleBitmap function creates a bitmap compatible with the device that is
		/// associated with the specified device context.
		/// </summary>
		/// <param name="hDC">Handle to a device context.</param>
		/// <param name="nWidth">The bitmap width, in pixels.</param>
		/// <param name="nHeight">The bitmap height, in pixels</param>
		/// <returns>If the function succeeds, the return value is the handle to a compatible bitmap (DDB).
		/// If the function fails, the return value is NULL.</returns>
		[DllImport("gdi32.dll", EntryPoint = "CreateCompatibleBitmap")]
	    private static extern IntPtr CreateCompatibleBitmap(IntPtr hDC, int nWidth, int nHeight) ;
		#endregion //CreateCompatibleBitmap()

		/// <summary>
		/// The CreateCompatibleDC function creates a memory device context (DC) compatible with the specified device.
		/// </summary>
		/// <remarks>
		/// The memory DC will be the same type as the one specified here. Undocumented in
		/// Windows 95/98.
		/// A memory device context is a block of memory that represents a display surface. It can therefore 
		/// be used to prepare images in memory before copying them to the actual display device. It is especially 
		/// useful for preparing animations and avoiding flicker, and it can be used similarly to a memory DC in X Windows.
		/// </remarks>
		#region CreateCompatibleDC()
		/// <summary>
		/// The CreateCompatibleDC function creates a memory device context (DC) compatible with the specified device.
		/// </summary>	
		/// <param name="hDC">Handle to an existing device context. If this handle is NULL, the
		/// function creates a memory device context compatible with the application's current screen.</param>
		/// <returns>If the function succeeds, the return value is the handle to a memory device context.
		/// If the function fails, the return value is NULL.</returns>
		[DllImport("gdi32.dll", EntryPoint = "CreateCompatibleDC")]
		private static extern IntPtr CreateCompatibleDC(IntPtr hDC);
		#endregion //CreateCompatibleDC()

		/// <summary>
		/// The DeleteDC function deletes the specified device context (DC).
		/// </summary>
		/// <remarks>
		/// An application must not delete a DC whose handle was obtained by calling the
		/// GetDC function. Instead, it must call the ReleaseDC function to free the DC.
		/// </remarks>
		#region DeleteDC()
		/// <summary>
		/// The DeleteDC function deletes the specified device context (DC).
		/// </summary>
		/// <param name="hDC">Handle to the device context.</param>
		/// <returns>If the function succeeds, the return value is nonzero. If the function
		/// fails, the return value is zero.</returns>
		[DllImport("gdi32.dll", EntryPoint = "DeleteDC")]
		private static extern bool DeleteDC(IntPtr hDC);
		#endregion //DeleteDC()

		/// <summary>
		/// The DeleteObject function deletes a logical pen, brush, font, bitmap, region, or palette,
		/// freeing all system resources associated with the object. After the object is deleted,
		/// the specified handle is no longer valid.
		/// </summary>
		/// <remarks>
		/// Do not delete a drawing object (pen or brush) while it is still selected into a DC.
		///
		/// When a pattern brush is deleted, the bitmap associated with the brush is not deleted.
		/// The bitmap must be deleted independently.
		/// </remarks>
		#region DeleteObject()
		/// <summary>
		/// The DeleteObject function deletes a logical pen, brush, font, bitmap, region, or palette,
		/// freeing all system resources associated with the object.
		/// </summary>
		/// <param name="hObject">Handle to a logical pen, brush, font, bitmap, region, or palette.</param>
		/// <returns>Returns nonzero if successful, or zero otherwise.</returns>
		[DllImport("gdi32.dll", EntryPoint = "DeleteObject")]
		private static extern bool DeleteObject(IntPtr hObject);
		#endregion //DeleteObject()

		/// <summary>
		/// The SelectObject function selects an object into the specified device context (DC).
		/// The new object replaces the previous object of the same type.
		/// </summary>
		/// <remarks>
		/// An application can select a brush into only one DC at a time.
		///
		/// Windows 95/98: Following are the DC object restrictions. If an application selects a brush
		/// or pen into a DC originally created by the GetWindowDC
		/// or GetDC function, the object assumes the brush or pen origin of the parent
		/// window. An application can select a pen into more than one DC at a time.
		///
		/// Windows NT: An application can select a pen or brush into only one DC at a time.
		///
		/// A bitmap cannot be selected into more than one DC at the same time.
		/// </remarks>
		#region SelectObject()
		/// <summary>
		/// The SelectObject function selects an object into the specified device context (DC).
		/// The new object replaces the previous object of the same type.
		/// </summary>
		/// <param name="hDC">Handle to the DC.</param>
		/// <param name="hObject">Handle to the object to be selected.</param>
		/// <returns>If the selected object is not a region and the function succeeds,
		/// the return value is a handle to the object being replaced. If the selected
		/// object is a region and the function succeeds, the return value is one of the
		/// following values. If the function fails, the return value is NULL.</returns>
		[DllImport("gdi32.dll", EntryPoint = "SelectObject")]
		private static extern IntPtr SelectObject(IntPtr hDC, IntPtr hObject);
		#endregion //SelectObject()

		/// <summary>
		/// The SRCCOPY raster-operation code copies the source rectangle directly to the 
		/// destination rectangle
		/// </summary>
		#region SRCCOPY
		/// <summary>
		/// The SRCCOPY raster-operation code copies the source rectangle directly to the 
		/// destination rectangle
		/// </summary>
		private const int SRCCOPY = 0x00CC0020;
		#endregion //SRCCOPY

		#endregion		

		#region Methods

		/// <summary>
		/// Creates an Image object containing a screen shot of the entire desktop
		/// </summary>
		/// <returns></returns>
		#region CaptureScreen()
		/// <summary>
		/// Creates an Image object containing a screen shot of the entire desktop
		/// </summary>
		/// <returns></returns>
		public static System.Drawing.Image CaptureScreen() 
		{
			// The desktop window covers the whole screen, so the result is a capture of the entire
			// display. It is built the same way as a single-window capture.
			return CaptureWindow(GetDesktopWindow());
		}
		#endregion

		/// <summary>
		/// Creates an Image object containing a screen shot of a specific window
		/// </summary>
		/// <param name="handle">The handle to the window. (In windows forms, this is obtained by the Handle property)</param>
		/// <returns></returns>
		#region CaptureWindow()
		/// <summary>
		/// Creates an Image object containing a screen shot of a specific window
		/// </summary>
		/// <param name="handle">The handle to the window. (In windows forms, this is obtained by the Handle property)</param>
		/// <returns></returns>
		public static System.Drawing.Image CaptureWindow(IntPtr handle) 
		{
			// get te hDC of the target window
			IntPtr hdcSrc = GetWindowDC(handle);
			// get the size
			RECT windowRect = new RECT();
			// GetWindowRect gives screen coordinates of the outer frame, title bar and borders
			// included. Only the differences are used, because the window DC below has its origin
			// at the window's own top-left corner.
			GetWindowRect(handle,ref windowRect);
			// create a device context we can copy to
			int width = windowRect.Right - windowRect.Left;
			// Example: Left 100, Top 50, Right 900, Bottom 650 gives an 800 x 600 capture.
			int height = windowRect.Bottom - windowRect.Top;
			// The memory DC must match the source device. The bitmap is then created from hdcSrc,
			// not hdcDest, because a new memory DC holds a 1x1 monochrome bitmap, and a bitmap
			// compatible with it would be monochrome. The old object is selected back before the
			// DC is deleted, so the bitmap is not left selected into it.
			IntPtr hdcDest = CreateCompatibleDC(hdcSrc);
			// create a bitmap we can copy it to
			IntPtr hBitmap = CreateCompatibleBitmap(hdcSrc,width,height);
			// select the bitmap object
			IntPtr hOld = SelectObject(hdcDest,hBitmap);
			// bitblt over
			BitBlt(hdcDest,0,0,width,height,hdcSrc,0,0,SRCCOPY);
			// restore selection
			SelectObject(hdcDest,hOld);
			// clean up 
			DeleteDC(hdcDest);
			// A DC from GetWindowDC must be freed with ReleaseDC, while the memory DC from
			// CreateCompatibleDC is freed with DeleteDC. Mixing the two calls up leaks a GDI
			// handle. The bitmap is already out of every DC when FromHbitmap reads it.
			ReleaseDC(handle,hdcSrc);

			// get a .NET image object for it
			Image img = System.Drawing.Image.FromHbitmap(hBitmap);
			// free up the Bitmap object
			DeleteObject(hBitmap);

			// FromHbitmap makes a GDI+ copy, so deleting hBitmap just above does not affect img.
			// The caller owns the returned Image and is responsible for disposing it.
			return img;
		}
		#endregion

		/// <summary>
		/// Captures a screen shot of a specific window, and saves it to a file
		/// </summary>
		/// <param name="handle"></param>
		/// <param name="filename"></param>
		/// <param name="format"></param>
		#region CaptureWindowToFile()
		/// <summary>
		/// Captures a screen shot of a specific window, and saves it to a file
		/// </summary>
		/// <param name="handle"></param>
		/// <param name="filename"></param>
		/// <param name="format"></param>
		public static void CaptureWindowToFile(IntPtr handle, string filename, ImageFormat format) 
		{
			// The encoder is chosen by format alone. The file name's extension is not checked
			// against it.
			Image img = CaptureWindow(handle);
			img.Save(filename,format);
		}
		#endregion

		/// <summary>
		/// Captures a screen shot of the entire desktop, and saves it to a file
		/// </summary>
		/// <param name="filename"></param>
		/// <param name="format"></param>
		#region CaptureScreenToFile()
		/// <summary>
		/// Captures a screen shot of the entire desktop, and saves it to a file
		/// </summary>
		/// <param name="filename"></param>
		/// <param name="format"></param>
		public static void CaptureScreenToFile(string filename, ImageFormat format) 
		{
			// Same as CaptureWindowToFile, but for the whole desktop.
			Image img = CaptureScreen();
			img.Save(filename,format);
		}
		#endregion

		#endregion
	}//End ScreenCapture Class
	#endregion //ScreenCapture class
}// End GALRIRIX.Common
