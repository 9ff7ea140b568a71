/*
 * Builds HTML documents from analytics results and stores them in a per-user folder tree on disk.
 * SaveRequestResult makes a file name from the result's type, name and completion time. AddToCache
 * then gets the target folder from GetCacheFolder, wraps the content with PrepareResult and writes
 * the file; a failure shows up only in the log and in a false return. Folders are created on
 * demand at every level: the root under Settings.Instance.AFMRoot, one folder per email and one
 * per access category. Both the email and the file name go through IsWithinFolder, which rejects
 * combined paths that resolve outside their parent folder.
 */
using log4net;
using GALRIRIX.GARTARO.Analytics.API;
using GALRIRIX.GARTARO.Common;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Script.Serialization;

namespace GALRIRIX.GARTARO.Analytics
{
    /// <summary>
    /// All members are static and the class holds no state of its own, so the only shared state is
    /// the directory tree on disk and the settings object that supplies its root.
    /// </summary>
    public class AnalyticsFM
    {
        /// <summary>
        /// One logger shared by every static method; it records each file write at debug level and
        /// every caught exception at error level.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(AnalyticsFM));

        /// <summary>
        /// Root of the cache tree, recomputed on every read, so a change to
        /// Settings.Instance.AFMRoot takes effect on the next call without a restart.
        /// </summary>
        public static string CacheFolder
        {
            get
            {
                // The fixed subfolder name is appended to the configured root, so every cached
                // document lives below this one folder.
                var path = Path.Combine(Settings.Instance.AFMRoot, "Аналитикс");
                // Checked on every read, so callers never need to create the root first;
                // Directory.CreateDirectory also creates any missing parent folders of the
                // configured root.
                if (!Directory.Exists(path))
                    Directory.CreateDirectory(path);
                // The path is returned exactly as Path.Combine produced it, without normalisation;
                // IsWithinFolder later normalises it with Path.GetFullPath before any comparison.
                return path;
            }
        }

        /// <summary>
        /// Сохраняет содержимое операции в кеш
        /// </summary>
        /// <param name="content">содержимое выполнения операции</param>
        /// <param name="fileName">имя файла</param>
        public static bool AddToCache(string content, string fileName, string email, int access, string code, string type)
        {
            // Every failure in this block is turned into a logged error and a false return. That
            // includes the ArgumentException from the path checks, an invalid email, a missing
            // settings value and I/O errors. Callers therefore see no exception.
            try
            {
                // Resolves, and creates if needed, the email and access-category folders; an email
                // that resolves outside the cache root throws here and ends in the catch below.
                var folder = GetCacheFolder(access, email);
                // If fileName is rooted, Path.Combine returns fileName alone and the folder is
                // dropped; a name containing ".." segments is combined as is. Both cases are
                // resolved and caught by the next check.
                var path = Path.Combine(folder, fileName);
                if (!IsWithinFolder(path, folder))
                    throw new ArgumentException(string.Format("Недопустимое имя файла {0}", fileName), "fileName");
                // FileMode.Create truncates an existing file of the same name, so saving the same
                // result twice replaces the earlier document. The file is opened before
                // PrepareResult runs, so an exception while building the document leaves an empty
                // file behind.
                using (var fs = new FileStream(path, FileMode.Create))
                {
                    // StreamWriter without an explicit encoding writes UTF-8, which matches the
                    // charset declared in the meta tag of the wrapped document.
                    using (var sw = new StreamWriter(fs))
                    {
                        // Logs the full resolved path, which makes it possible to trace where a
                        // given result landed in the email and access tree.
                        log.DebugFormat("AddToCache. Запись данных в файл {0}", path);
                        // декорим рассчитанный документ
                        var decoratedDoc = PrepareResult(content, type, code);
                        // The whole decorated document is written in one call; disposing the
                        // writer and then the stream flushes it to disk.
                        sw.Write(decoratedDoc);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the exception text is logged; the file name and email are not included in
                // this message.
                log.Error(ex.ToString());
                // False is returned only when an exception was thrown somewhere above.
                return false;
            }
            // Reached only when the write completed without an exception.
            return true;
        }

        /// <summary>
        /// Entry point for storing a finished request. The display name, readable type and
        /// completion time become the file name, and the content is wrapped and written through
        /// AddToCache.
        /// </summary>
        public static string SaveRequestResult(string name, int access, string readebleType, string content, string email, string code, string type, string dateCompleted)
        {
            // The file name is built only from these three values, so two results with equal type,
            // name and completion time map to the same file and the later one overwrites the
            // earlier.
            var fileName = AnalyticsFM.PrepareFileName(name, readebleType, dateCompleted);
            // The value logged here is the bare file name; the full folder path is logged later
            // inside AddToCache.
            log.DebugFormat("SaveRequestResult. Создаем файл кэша {0}", fileName);
            // The boolean result of AddToCache is not checked here, so the file name is returned
            // whether or not the write succeeded; a caller that needs to know must inspect the
            // file or the error log.
            AddToCache(content, fileName, email, access, code, type);
            // Only the name is returned, not the full path; a caller needs the same email and
            // access values and GetCacheFolder to locate the file again.
            return fileName;
        }

        /// <summary>
        /// Produces "type_(name)_time.html". Example: readebleType "A/B", name "x y" and
        /// dateCompleted "1:2" become "A_B_(x_y)_1_2.html".
        /// </summary>
        public static string PrepareFileName(string name, string readebleType, string dateCompleted)
        {
            // Trim runs after the replacement, and spaces are already turned into '_', so Trim
            // only strips other whitespace such as tabs or line breaks. A leading space therefore
            // survives as a leading underscore.
            return string.Format("{0}_({1})_{2}.html",
                ReplaceInvalidCharsInFileName(readebleType, '_').Trim(),
                ReplaceInvalidCharsInFileName(name, '_').Trim(),
                ReplaceInvalidCharsInFileName(dateCompleted, '_').Trim());
        }

        /// <summary>
        /// Maps each character of the input to itself or to replacingChar, so the output always has
        /// the same length as the input. A null input throws at the foreach, and an empty input
        /// returns an empty string.
        /// </summary>
        public static string ReplaceInvalidCharsInFileName(string filename, char replacingChar)
        {
            // Built character by character; a single pass over the input is enough because each
            // character is handled on its own.
            var sb = new StringBuilder();
            // A fixed set of ten characters: the wildcard, quote, angle bracket, pipe, colon and
            // slash characters that Windows rejects in file names, plus the space. Dots and the
            // other characters from Path.GetInvalidFileNameChars, such as control characters, are
            // not in this set and pass through unchanged.
            var wcInvalids = new[] { '*', '?', '\"', '<', '>', '|', ' ', ':', '/', '\\' };

            // Characters are compared one at a time. Replacing a character never changes later
            // ones, so the order of characters in the input is kept.
            foreach (var ch in filename)
            {
                // CompareTo(ch) == 0 on char is an exact ordinal match, so the check is case
                // sensitive and a look-alike character from another alphabet is not replaced.
                if (Array.Exists(wcInvalids, a => a.CompareTo(ch) == 0))
                    sb.Append(replacingChar);
                else
                    sb.Append(ch);
            }

            // Example: ReplaceInvalidCharsInFileName("a b?c", '-') returns "a-b-c".
            return sb.ToString();
        }

        /// <summary>
        /// Обрамляет контент html файла в стили ссылок и заголовка.
        /// </summary>
        private static string PrepareResult(string html, string type, string code)
        {
            // The template is one verbatim string, where a doubled quote stands for a single quote
            // character; href=""#"" therefore produces href="#" in the output. The result combines
            // the full stylesheet, a toolbar with a back link to the personal page, a save button,
            // an e-mail link and a print link, followed by the content. Background images are
            // embedded as data URLs, so the saved file refers to no image files of its own. The
            // link from APIStorageLinks.GetLinkToSendByEmail(code, type) and the html argument are
            // both inserted as is, with no encoding. A null html or link becomes an empty string
            // through concatenation.
            var decorated = @"<html>
<head>
<meta http-equiv='Content-Type' content='text/html; charset=utf-8'>
<meta http-equiv='X-UA-Compatible' content='IE=8' />
<style>
html, body, div, span, applet, object, iframe, h2, h2, h3, h4, h5, h6, p, blockquote, pre, a, abbr, acronym, address, big, cite, code, del, dfn, em, font, img, ins, kbd, q, s, samp, small, strike, strong, sub, sup, tt, var, dl, dt, dd, ol, ul, li, fieldset, form, label, legend, table, caption, tbody, tfoot, thead, tr, th, td {
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
line-height: 1.2em;
font-family: Segoe UI; 
}
.link-go-back {
position: absolute;
top: 0;
left: 90px;
display: block;
height: 18px;
width: 44px;
padding: 4px 0 0 17px;
line-height: 11px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAD0AAAAwCAYAAACi/HI3AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RkU3NDg3RTVGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RkU3NDg3RTZGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpGRTc0ODdFM0ZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpGRTc0ODdFNEZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PhlzvYQAAAHZSURBVHja7Jo9TsNAEIVnrXTxJhbhCkCTA4QCKPg5B6JJFVFDJIQoQkubgtyACwQoUAqgThrEFRJkbKe1eRPWUgpLJHSe3ZGeNiu5+fJmZ8cjqyzLaDKZbBHRLXQE1UlefENP0EWz2fxU4/F4G5t36AYamAdKE4D48xmYykaeQVdQi6Ef8GME3ZXRwlWgl+DPsex7JqUHZEfcQycMXYMiG4iRFQkW3yMLw0HbEpVVKmO73c76/b4qqIYynWZgq5xeBi6C73Q6yp1pCU7zOc4dtupMF8GWPbj3ZidLC7ZO722yM3PNiYN20A5aBHRk3qnFByq3jyVhaB6YnVpiMs/JhtyRdaFXc1fz2CgW6LA2wNfQrjIj4B1setAxpAU6zEY+QpdoZj7yQpaaNROa1tkyJ7eh7PJbYyMIarpKnievoKdpSlE8p9lXGGLb4jPd22wEQb2mSWqwkUFdk1IUTGdhbzH31n7VitKtfb6xzNxbYkoXO754mXRzbwdtPfTewaFd0NKAOSqrAhfBj16e3ZkW4TQ7mTtcVlf/5bQk2LXSWxq4u6cdtIN20CKgIx6n2BBpuhiV/c6942RuBXSc8LdzNGTo7nQWht9RnP8TIh1mPuZkXivn3j8CDABNoKs4Ai596AAAAABJRU5ErkJggg==') 0 -2px no-repeat;
font-size: 12px;
text-decoration: none;
color: #666666;
}
.link-go-back:hover {
background-position: 0 -26px;
color: #333333;
}
#pau-openreq-action {
cursor: pointer;
}
.buttons .btn-styled {
float: left;
}
.btn-styled-red {
padding: 12px 25px;
margin-left: 10px;
}
.btn-styled-red, .btn-styled-red:hover {
color: #fff;
text-decoration: none;
}
.btn-styled {
position: relative;
display: inline-block;
vertical-align: middle;
font-size: 16px;
cursor: pointer;
text-align: center;
}
.btn-styled .btn-styled-m {
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}
.buttons {
width: 700px;
}
.buttons .btn-styled {
float: left;
}
.btn-styled.btn-styled-red .btn-styled-l {
background-position: 0 0;
}
.btn-styled.btn-styled-red .btn-styled-m {
background-position: 0 -44px !important;
background-repeat: repeat-x !important;
}
.btn-styled .btn-styled-m {
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}
.btn-styled.btn-styled-red .btn-styled-l, .btn-styled.btn-styled-red .btn-styled-m, .btn-styled.btn-styled-red .btn-styled-r {
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAUAAAGMCAYAAAASp2hBAAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RTNBMjlFRjZGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RTNBMjlFRjdGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpFM0EyOUVGNEZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpFM0EyOUVGNUZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PoyV7RwAAAO9SURBVHja7FjPaxNBGJ2Z3U3SNCVVRKEXEYWCVitSz6VnoXqQXnrwIgheeuihf0IpFCoIQo+CF8GCCJ5LKZSUVqy/Di1KqS2lirU1pj+STfZzvp1du9l8kd0ujf2RwBDy9n3f7Ezy5r0sZ+rFP9y525rSjSFdiC4dgalbt9uaY/FJzlgaGQhqZxLxQcYgDU4ZgvE41zqZizigIThLMQ+KoAAPywUlCQiQEWDNyoEqp5nBe4a4T3L2aBOFWCaL1NMHCka8gvesWTnJtMGSZW3ZfZ2BoLVZNKfB2SxwmOarb2vDkp1zmRpenNrc2JQfZy80JFsSQjvLUVxyxJgS1ik5GrkrQxQZagolxFd6eoG8pYoV+b9JtUwg104wgWQCHLbyKsuM1jPEfQbe5OAThVgmi9STAKv8loL2rFl5FRXTW8cizI7yu0mBpyvA5Z7ebNGyxnNFc+DqyxfzKHXpeazJEKJb+mYG/ROJAhg4Jy2klX8yrezblP7ZhW9lvzrZK4mHAPVLFnVt1rV5ZLRpMdiu0OaGaWbw2l9mCSCH/ok+qssPO+tmYeb52urI6PLSGwnmUYY35NjCajl+yVHAymY0UMfWuStY+33pwcPWlBEbMjRNZdr39+63NccbVKYFJ9Oea0wOcqlNVpZpBZFpucy04M+0DGqVFY8ds0q5RTAtOBlbFzjo7vsfyj8yrZmf3ku0CjTHVpaHTQtyLtnOtJM/vstMC7MXG1MtCS1Upv3d1w8BHSH4SRvYeg7Ej44ds0q5RTAtOBlbF9hMDyAFhQhmBDNEps329WfNUmk8ZxYGzo8+UZlWtpSZVuuWvplB/7QzrXtEoG+if1ZmWuFkWq82uZtpiWWKujbr2jwy2rTAybTenhtmXmVal1iUmRb90860RbB21vP5mWdfF0cef17Yb6aduHK9NalpQzrnKtO+vnytLW0Yvue0ekxmWl6eaWOa6PTHA0PjPOUHBSq1IkhwCqwhUxCgiDhR0J6HspxiChFlQ2o2USBm9Ye3JLOEOsILzrAz7UahMO0HzbHFL8P4f5N70ilMrK3az2kvpdMtCV0Pk2nn2jsqM63/Hp2bp0BOLJMup8D/zRQEKCJOFLTnoSynmEJE2ZCaTRSYSWszeE96IlLvBDNEpn3b3pGVPjy+XSoNdH6aU5lWcN4UE6Jb+mYG/dM5jJXk0TfRP1Wm9Uwu/VNlWu8y5SngZNrK+xR1bda1eWS0uZdpPeDPvMq0wrVD9E30T5VpGeys7+7OPF2YH3n08V3ITPtHgAEAp4DxE7zXljsAAAAASUVORK5CYII=') no-repeat;
}
.btn-styled.btn-styled-red .btn-styled-r {
background-position: 0 -88px;
}
.btn-styled .btn-styled-r {
position: absolute;
top: 0;
right: 0;
bottom: 0;
width: 5px;
z-index: 0;
}
.btn-styled-text {
position: relative;
z-index: 2;
}
.btn-styled.btn-styled-red:hover .btn-styled-m {
background-position: 0 -176px !important;
}
.btn-styled .btn-styled-l {
position: absolute;
top: 0;
left: 0;
bottom: 0;
width: 5px;
z-index: 0;
}
body { 
padding: 40px;
color: #000000;
font-size: 15px;
background: #FFFFFF;
}
* {
line-height: 1.2em;
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
}
.buttons .print-link {
float: right;
margin-top: 13px;
}
.print-link {
color: #333333;
font-size: 17px;
text-decoration: none;
padding: 0 0 0 27px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
display: block;
cursor: pointer;
}
.print-link:hover {
color: #666666;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
}
.not-print {
height: 55px;
display: none;
}
@media print {
.not-print {
display: none;
}
}
</style>
</head>
<body>
<div id='not-print' class='not-print'>
<a href='/user/personal/' id='pau-request-close' class='link-go-back'>Назад</a>
<div class='buttons'>
<a id='pau-save-document' class='btn-styled btn-styled-red' href=""#"">
<span class=""btn-styled-l""></span>
<span class=""btn-styled-m""></span>
<span class=""btn-styled-r""></span>
<span class=""btn-styled-text"">Сохранить как</span>
</a><a class='btn-styled btn-styled-red' href='" + APIStorageLinks.GetLinkToSendByEmail(code, type) + @"'>
<span class='btn-styled-l'></span>
<span class='btn-styled-m'></span>
<span class='btn-styled-r'></span>
<span class='btn-styled-text'>Отправить по электронной почте</span>
</a>
<a onclick='window.print();' class='print-link'>Печать документа</a>
<div class='clear'>
</div>
</div>
</div>
<div id='pau-openreq-wrapper'>
 " + html + @"
</div>
</body>
</html>
";
            // The string is assembled once per call from the literal and the two inserted values,
            // with nothing cached between calls.
            return decorated;
        }

        /// <summary>
        /// Wraps content in the same stylesheet as PrepareResult but writes the content wrapper
        /// straight into the body, with no toolbar and no link. It therefore needs no code or type
        /// argument. Nothing is written to disk here; the caller gets the string back.
        /// </summary>
        public static string PrepareHtml(string html)
        {
            // The head is built from ordinary strings with "\n" line breaks and then joined to the
            // verbatim stylesheet. The output has the same structure as PrepareResult, except that
            // the back, save, e-mail and print controls are left out.
            var decorated = "<html>\n" +
                "<head>\n" +
                "<meta http-equiv='Content-Type' content='text/html; charset=utf-8'>\n" +
                "<meta http-equiv='X-UA-Compatible' content='IE=8' />\n" +
@"<style>
html, body, div, span, applet, object, iframe, h2, h2, h3, h4, h5, h6, p, blockquote, pre, a, abbr, acronym, address, big, cite, code, del, dfn, em, font, img, ins, kbd, q, s, samp, small, strike, strong, sub, sup, tt, var, dl, dt, dd, ol, ul, li, fieldset, form, label, legend, table, caption, tbody, tfoot, thead, tr, th, td {
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
line-height: 1.2em;
font-family: Segoe UI; 
}
.link-go-back {
position: absolute;
top: 0;
left: 90px;
display: block;
height: 18px;
width: 44px;
padding: 4px 0 0 17px;
line-height: 11px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAD0AAAAwCAYAAACi/HI3AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RkU3NDg3RTVGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RkU3NDg3RTZGQjZCMTFFMzhFNzFDQjcwMEVGRTQwRDEiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpGRTc0ODdFM0ZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpGRTc0ODdFNEZCNkIxMUUzOEU3MUNCNzAwRUZFNDBEMSIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PhlzvYQAAAHZSURBVHja7Jo9TsNAEIVnrXTxJhbhCkCTA4QCKPg5B6JJFVFDJIQoQkubgtyACwQoUAqgThrEFRJkbKe1eRPWUgpLJHSe3ZGeNiu5+fJmZ8cjqyzLaDKZbBHRLXQE1UlefENP0EWz2fxU4/F4G5t36AYamAdKE4D48xmYykaeQVdQi6Ef8GME3ZXRwlWgl+DPsex7JqUHZEfcQycMXYMiG4iRFQkW3yMLw0HbEpVVKmO73c76/b4qqIYynWZgq5xeBi6C73Q6yp1pCU7zOc4dtupMF8GWPbj3ZidLC7ZO722yM3PNiYN20A5aBHRk3qnFByq3jyVhaB6YnVpiMs/JhtyRdaFXc1fz2CgW6LA2wNfQrjIj4B1setAxpAU6zEY+QpdoZj7yQpaaNROa1tkyJ7eh7PJbYyMIarpKnievoKdpSlE8p9lXGGLb4jPd22wEQb2mSWqwkUFdk1IUTGdhbzH31n7VitKtfb6xzNxbYkoXO754mXRzbwdtPfTewaFd0NKAOSqrAhfBj16e3ZkW4TQ7mTtcVlf/5bQk2LXSWxq4u6cdtIN20CKgIx6n2BBpuhiV/c6942RuBXSc8LdzNGTo7nQWht9RnP8TIh1mPuZkXivn3j8CDABNoKs4Ai596AAAAABJRU5ErkJggg==') 0 -2px no-repeat;
font-size: 12px;
text-decoration: none;
color: #666666;
}
.link-go-back:hover {
background-position: 0 -26px;
color: #333333;
}
#pau-openreq-action {
cursor: pointer;
}
.buttons .btn-styled {
float: left;
}
.btn-styled-red {
padding: 12px 25px;
margin-left: 10px;
}
.btn-styled-red, .btn-styled-red:hover {
color: #fff;
text-decoration: none;
}
.btn-styled {
position: relative;
display: inline-block;
vertical-align: middle;
font-size: 16px;
cursor: pointer;
text-align: center;
}
.btn-styled .btn-styled-m {
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}
.buttons {
width: 700px;
}
.buttons .btn-styled {
float: left;
}
.btn-styled.btn-styled-red .btn-styled-l {
background-position: 0 0;
}
.btn-styled.btn-styled-red .btn-styled-m {
background-position: 0 -44px !important;
background-repeat: repeat-x !important;
}
.btn-styled .btn-styled-m {
position: absolute;
top: 0;
left: 5px;
right: 5px;
bottom: 0;
z-index: 0;
}
.btn-styled.btn-styled-red .btn-styled-l, .btn-styled.btn-styled-red .btn-styled-m, .btn-styled.btn-styled-red .btn-styled-r {
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAUAAAGMCAYAAAASp2hBAAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAAyJpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuMy1jMDExIDY2LjE0NTY2MSwgMjAxMi8wMi8wNi0xNDo1NjoyNyAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvIiB4bWxuczp4bXBNTT0iaHR0cDovL25zLmFkb2JlLmNvbS94YXAvMS4wL21tLyIgeG1sbnM6c3RSZWY9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9zVHlwZS9SZXNvdXJjZVJlZiMiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENTNiAoV2luZG93cykiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6RTNBMjlFRjZGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6RTNBMjlFRjdGQjY0MTFFMzg5RDFDM0ZCRDBGRDRBNDgiPiA8eG1wTU06RGVyaXZlZEZyb20gc3RSZWY6aW5zdGFuY2VJRD0ieG1wLmlpZDpFM0EyOUVGNEZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIgc3RSZWY6ZG9jdW1lbnRJRD0ieG1wLmRpZDpFM0EyOUVGNUZCNjQxMUUzODlEMUMzRkJEMEZENEE0OCIvPiA8L3JkZjpEZXNjcmlwdGlvbj4gPC9yZGY6UkRGPiA8L3g6eG1wbWV0YT4gPD94cGFja2V0IGVuZD0iciI/PoyV7RwAAAO9SURBVHja7FjPaxNBGJ2Z3U3SNCVVRKEXEYWCVitSz6VnoXqQXnrwIgheeuihf0IpFCoIQo+CF8GCCJ5LKZSUVqy/Di1KqS2lirU1pj+STfZzvp1du9l8kd0ujf2RwBDy9n3f7Ezy5r0sZ+rFP9y525rSjSFdiC4dgalbt9uaY/FJzlgaGQhqZxLxQcYgDU4ZgvE41zqZizigIThLMQ+KoAAPywUlCQiQEWDNyoEqp5nBe4a4T3L2aBOFWCaL1NMHCka8gvesWTnJtMGSZW3ZfZ2BoLVZNKfB2SxwmOarb2vDkp1zmRpenNrc2JQfZy80JFsSQjvLUVxyxJgS1ik5GrkrQxQZagolxFd6eoG8pYoV+b9JtUwg104wgWQCHLbyKsuM1jPEfQbe5OAThVgmi9STAKv8loL2rFl5FRXTW8cizI7yu0mBpyvA5Z7ebNGyxnNFc+DqyxfzKHXpeazJEKJb+mYG/ROJAhg4Jy2klX8yrezblP7ZhW9lvzrZK4mHAPVLFnVt1rV5ZLRpMdiu0OaGaWbw2l9mCSCH/ok+qssPO+tmYeb52urI6PLSGwnmUYY35NjCajl+yVHAymY0UMfWuStY+33pwcPWlBEbMjRNZdr39+63NccbVKYFJ9Oea0wOcqlNVpZpBZFpucy04M+0DGqVFY8ds0q5RTAtOBlbFzjo7vsfyj8yrZmf3ku0CjTHVpaHTQtyLtnOtJM/vstMC7MXG1MtCS1Upv3d1w8BHSH4SRvYeg7Ej44ds0q5RTAtOBlbF9hMDyAFhQhmBDNEps329WfNUmk8ZxYGzo8+UZlWtpSZVuuWvplB/7QzrXtEoG+if1ZmWuFkWq82uZtpiWWKujbr2jwy2rTAybTenhtmXmVal1iUmRb90860RbB21vP5mWdfF0cef17Yb6aduHK9NalpQzrnKtO+vnytLW0Yvue0ekxmWl6eaWOa6PTHA0PjPOUHBSq1IkhwCqwhUxCgiDhR0J6HspxiChFlQ2o2USBm9Ye3JLOEOsILzrAz7UahMO0HzbHFL8P4f5N70ilMrK3az2kvpdMtCV0Pk2nn2jsqM63/Hp2bp0BOLJMup8D/zRQEKCJOFLTnoSynmEJE2ZCaTRSYSWszeE96IlLvBDNEpn3b3pGVPjy+XSoNdH6aU5lWcN4UE6Jb+mYG/dM5jJXk0TfRP1Wm9Uwu/VNlWu8y5SngZNrK+xR1bda1eWS0uZdpPeDPvMq0wrVD9E30T5VpGeys7+7OPF2YH3n08V3ITPtHgAEAp4DxE7zXljsAAAAASUVORK5CYII=') no-repeat;
}
.btn-styled.btn-styled-red .btn-styled-r {
background-position: 0 -88px;
}
.btn-styled .btn-styled-r {
position: absolute;
top: 0;
right: 0;
bottom: 0;
width: 5px;
z-index: 0;
}
.btn-styled-text {
position: relative;
z-index: 2;
}
.btn-styled.btn-styled-red:hover .btn-styled-m {
background-position: 0 -176px !important;
}
.btn-styled .btn-styled-l {
position: absolute;
top: 0;
left: 0;
bottom: 0;
width: 5px;
z-index: 0;
}
body { 
padding: 40px;
color: #000000;
font-size: 15px;
background: #FFFFFF;
}
* {
line-height: 1.2em;
margin: 0;
padding: 0;
border: 0;
outline: 0;
vertical-align: baseline;
}
.buttons .print-link {
float: right;
margin-top: 13px;
}
.print-link {
color: #333333;
font-size: 17px;
text-decoration: none;
padding: 0 0 0 27px;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
display: block;
cursor: pointer;
}
.print-link:hover {
color: #666666;
background: url('data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAABgAAAAYCAYAAADgdz34AAAAGXRFWHRTb2Z0d2FyZQBBZG9iZSBJbWFnZVJlYWR5ccllPAAAA2lpVFh0WE1MOmNvbS5hZG9iZS54bXAAAAAAADw/eHBhY2tldCBiZWdpbj0i77u/IiBpZD0iVzVNME1wQ2VoaUh6cmVTek5UY3prYzlkIj8+IDx4OnhtcG1ldGEgeG1sbnM6eD0iYWRvYmU6bnM6bWV0YS8iIHg6eG1wdGs9IkFkb2JlIFhNUCBDb3JlIDUuNS1jMDE0IDc5LjE1MTQ4MSwgMjAxMy8wMy8xMy0xMjowOToxNSAgICAgICAgIj4gPHJkZjpSREYgeG1sbnM6cmRmPSJodHRwOi8vd3d3LnczLm9yZy8xOTk5LzAyLzIyLXJkZi1zeW50YXgtbnMjIj4gPHJkZjpEZXNjcmlwdGlvbiByZGY6YWJvdXQ9IiIgeG1sbnM6eG1wTU09Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC9tbS8iIHhtbG5zOnN0UmVmPSJodHRwOi8vbnMuYWRvYmUuY29tL3hhcC8xLjAvc1R5cGUvUmVzb3VyY2VSZWYjIiB4bWxuczp4bXA9Imh0dHA6Ly9ucy5hZG9iZS5jb20veGFwLzEuMC8iIHhtcE1NOk9yaWdpbmFsRG9jdW1lbnRJRD0ieG1wLmRpZDo4NDljNzRmZC0zMTQ3LWY3NDMtOWI2ZC0zOTYxMjk0NjdlOGQiIHhtcE1NOkRvY3VtZW50SUQ9InhtcC5kaWQ6QUE2RkU1MDgxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcE1NOkluc3RhbmNlSUQ9InhtcC5paWQ6QUE2RkU1MDcxQjkxMTFFMzk3NURFQkE5OTQ1QjMzMkIiIHhtcDpDcmVhdG9yVG9vbD0iQWRvYmUgUGhvdG9zaG9wIENDIChXaW5kb3dzKSI+IDx4bXBNTTpEZXJpdmVkRnJvbSBzdFJlZjppbnN0YW5jZUlEPSJ4bXAuaWlkOkYwNkEyM0Y4MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIiBzdFJlZjpkb2N1bWVudElEPSJ4bXAuZGlkOkYwNkEyM0Y5MDVBQTExRTNBNTE1RUI2N0Y4QzMxQTkxIi8+IDwvcmRmOkRlc2NyaXB0aW9uPiA8L3JkZjpSREY+IDwveDp4bXBtZXRhPiA8P3hwYWNrZXQgZW5kPSJyIj8+v/c4tQAAAOZJREFUeNpi/P//PwMtARMDjcGoBQQBCzZBExMTGPMDEPMTMOMjEAucOXMGqyQjeipCMpwkC2AcdItYCGgWoEUceALxMyD+TyJ+BtVL0IK5QCxJhmMloXoJWiBJQYhIEpWKYMDDw2Pbjh07ThNQYwpU40VSMoWBlpYW7xcvXmy9cOECVgMMDAxADvCGxgHpFoAAkuE9aFIluCwmyQJkA7EJgtI9Wt4haMFzHBHdQ4SFL4ixIAWa3CSI8QESeArEacRYsI0MHzASHUToZQkopUAjE8MH+vr627DpwVvYjVY4w88CgAADAKl4U+byJaCHAAAAAElFTkSuQmCC') left center no-repeat;
}
.not-print {
height: 55px;
display: none;
}
@media print {
.not-print {
display: none;
}
}
</style>"+
                "\n</head>\n" +
                "<body>\n" +
                "<div id='pau-openreq-wrapper'>\n" +
                @" " + html + @"
</div>
</body>
</html>
";
            // A null html is concatenated as an empty string, giving a styled but empty wrapper.
            return decorated;
        }

        /// <summary>
        /// Opens the user's folder for the given access category in Windows Explorer.
        /// GetCacheFolder runs first, so the folder tree is created even if nothing has been saved
        /// yet, and an email that resolves outside the cache root throws ArgumentException to this
        /// caller, since nothing here catches it.
        /// </summary>
        public static void OpenDocsFolder(string email, int access)
        {
            // The "/e," switch and the quoted path are passed as one argument string; the quotes
            // keep folder names with spaces, such as the access-category names, as a single path
            // for Explorer.
            Process.Start("EXPLORER.EXE", string.Format("/e, \"{0}\"", GetCacheFolder(access,email)));
        }

        /// <summary>
        /// Returns true when path is the folder itself or lies anywhere beneath it, after both have
        /// been made absolute. Neither path has to exist on disk, since only the strings are
        /// compared.
        /// </summary>
        private static bool IsWithinFolder(string path, string folder)
        {
            // Path.GetFullPath resolves "." and ".." segments and relative paths against the
            // process's current directory. Trailing separators are trimmed so that "C:\a\" and
            // "C:\a" compare equal.
            var fullPath = Path.GetFullPath(path).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            // The base is normalised the same way as the path, so a folder given with a trailing
            // separator or with ".." segments still compares correctly.
            var basePath = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            // The comparison ignores case because Windows paths do. Adding the separator to
            // basePath keeps sibling prefixes out: with base "C:\a\b", the path "C:\a\bc\f" does
            // not start with "C:\a\b\" and is rejected, while "C:\a\b\f" is accepted.
            return string.Equals(fullPath, basePath, StringComparison.OrdinalIgnoreCase)
                || fullPath.StartsWith(basePath + Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase);
        }

        public static string GetCacheFolder(int access, string email)
        {
            // Read once into a local because every read of CacheFolder repeats the directory
            // check. Both the combine below and the check against it use this same value.
            var cacheFolder = CacheFolder;
            // A null email makes Path.Combine throw ArgumentNullException. An email containing
            // separators, such as "a\b", makes nested folders, which are accepted as long as they
            // stay below the root.
            var path = Path.Combine(cacheFolder, email);
            // An email such as "..\x" resolves outside the cache root and is refused. An empty
            // email resolves to the root itself, which passes, so the category folder is then
            // created directly under the root.
            if (!IsWithinFolder(path, cacheFolder))
                throw new ArgumentException(string.Format("Недопустимое имя папки {0}", email), "email");
            // The email folder is created before the access value is examined, so it exists even
            // when the access value matches none of the cases below.
            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);
            // The empty string is the fallback for any access value other than 1, 2 or 3.
            var accessFolder = String.Empty;

            // Only the three listed values select a category folder; there is no default branch,
            // so any other value such as 0 or 4 leaves accessFolder empty.
            switch (access)
            {
                // Access value 1 selects the folder for legal entities.
                case 1:
                {
                    accessFolder = "Юридические лица";
                    break;
                }
                // Access value 2 selects the folder for individual entrepreneurs.
                case 2:
                {
                    accessFolder = "Индивидуальные предприниматели";
                    break;
                }
                // Access value 3 selects the folder for private individuals.
                case 3:
                {
                    accessFolder = "Физические лица";
                    break;
                }

            }

            // With an empty accessFolder, Path.Combine returns path unchanged, so documents for an
            // unmatched access value are stored directly in the email folder, next to the category
            // folders.
            var accessPath = Path.Combine(path, accessFolder);
            // Creating the folder here means AddToCache and OpenDocsFolder can rely on the
            // returned folder existing when this method returns normally.
            if (!Directory.Exists(accessPath))
                Directory.CreateDirectory(accessPath);

            // The returned path is not normalised, so it may still contain whatever relative
            // segments the email carried; AddToCache compares it again through IsWithinFolder
            // before writing.
            return accessPath;
        }
    }
}
