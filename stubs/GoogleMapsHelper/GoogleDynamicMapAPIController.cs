// Stand-in for GoogleMapsHelper.GoogleDynamicMapAPIController (drives a Google Maps JavaScript map in
// the embedded browser; the map service can't be reached here): it keeps the markers, centre, zoom
// and geofence it is told and hands each change to the browser stand-in as a script calling the
// functions of the map page (Web/index.html).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CefSharp.WinForms;

namespace GoogleMapsHelper
{
    public class MapDownloadCompleteEventArgs : EventArgs
    {
        public bool error;
        public string errorString;

        public MapDownloadCompleteEventArgs(bool inError, string inErrorString)
        {
            error = inError;
            errorString = inErrorString;
        }
    }

    public delegate void MapDownloadCompleteEventHandler(object sender, MapDownloadCompleteEventArgs args);

    public class GoogleDynamicMapAPIController
    {
        public class Marker
        {
            public float Latitude;
            public float Longitude;
            public string Icon;
            public string Title;
            public string Label;
            public string InfoWindow;
        }

        public class JavascriptExecutedEventArgs : EventArgs
        {
            public string script;

            public JavascriptExecutedEventArgs(string inScript) { script = inScript; }
        }

        public delegate void JavascriptExecutedEventHandler(object sender, JavascriptExecutedEventArgs args);

        public event MapDownloadCompleteEventHandler MapDownloadCompleteEvent;
        public event JavascriptExecutedEventHandler JavascriptExecutedEvent;

        private readonly Dictionary<string, Marker> _markers = new Dictionary<string, Marker>();
        private ChromiumWebBrowser _browser;

        public GoogleDynamicMapAPIController(string apiKey)
        {
            ApiKey = apiKey;
        }

        public string ApiKey { get; }
        public float CenterLatitude { get; private set; }
        public float CenterLongitude { get; private set; }
        public int Zoom { get; private set; }
        public float[] Geofence { get; private set; }

        public IDictionary<string, Marker> Markers
        {
            get { lock (_markers) return new Dictionary<string, Marker>(_markers); }
        }

        public void Init(ChromiumWebBrowser browser)
        {
            _browser = browser;
        }

        /// <summary>Loads the map page from a file, then centres and zooms it; the result comes by MapDownloadCompleteEvent.</summary>
        public void DownloadMapFromFile(string path, float latitude, float longitude, int zoom)
        {
            string localPath = path.Replace('\\', Path.DirectorySeparatorChar);
            Task.Run(() =>
            {
                if (_browser == null || !File.Exists(localPath))
                {
                    MapDownloadCompleteEvent?.Invoke(this, new MapDownloadCompleteEventArgs(true, _browser == null ? "No browser" : "Map page not found: " + path));
                    return;
                }
                _browser.Load(new Uri(Path.GetFullPath(localPath)).AbsoluteUri);
                CenterLatitude = latitude;
                CenterLongitude = longitude;
                Zoom = zoom;
                Run("initMap", latitude, longitude, zoom);
                MapDownloadCompleteEvent?.Invoke(this, new MapDownloadCompleteEventArgs(false, ""));
            });
        }

        public void AddMarker(string name, float latitude, float longitude, string icon, string title, string label)
        {
            lock (_markers) _markers[name] = new Marker { Latitude = latitude, Longitude = longitude, Icon = icon, Title = title, Label = label };
            Run("addMarker", name, latitude, longitude, icon, title, label);
        }

        public void SetMarkerInfoWindow(string name, string html)
        {
            lock (_markers)
            {
                if (!_markers.TryGetValue(name, out Marker marker)) return;
                marker.InfoWindow = html;
            }
            Run("setMarkerInfoWindow", name, html);
        }

        public void SetMarkerLocation(string name, float latitude, float longitude)
        {
            lock (_markers)
            {
                if (!_markers.TryGetValue(name, out Marker marker)) return;
                marker.Latitude = latitude;
                marker.Longitude = longitude;
            }
            Run("setMarkerLocation", name, latitude, longitude);
        }

        public void RemoveMarker(string name)
        {
            lock (_markers) _markers.Remove(name);
            Run("removeMarker", name);
        }

        public void RemoveAllMarkers()
        {
            lock (_markers) _markers.Clear();
            Run("removeAllMarkers");
        }

        public void SetMapZoom(int zoom)
        {
            Zoom = zoom;
            Run("setZoom", zoom);
        }

        public void SetMapCenter(float latitude, float longitude)
        {
            CenterLatitude = latitude;
            CenterLongitude = longitude;
            Run("setCenter", latitude, longitude);
        }

        public void EnsureMapMarkersVisible()
        {
            EnsureMapMarkersVisible(Markers.Keys.ToList());
        }

        /// <summary>Centres the map on the named markers' bounds (the page fits its zoom to them).</summary>
        public void EnsureMapMarkersVisible(List<string> markerNames)
        {
            List<Marker> shown;
            lock (_markers) shown = markerNames.Where(_markers.ContainsKey).Select(n => _markers[n]).ToList();
            if (shown.Count == 0) return;
            CenterLatitude = (shown.Min(m => m.Latitude) + shown.Max(m => m.Latitude)) / 2;
            CenterLongitude = (shown.Min(m => m.Longitude) + shown.Max(m => m.Longitude)) / 2;
            Run("fitMarkers", markerNames.ToArray());
        }

        public void DrawGeofenceFromTwoPoints(float topLeftLatitude, float topLeftLongitude, float bottomRightLatitude, float bottomRightLongitude)
        {
            Geofence = new[] { topLeftLatitude, topLeftLongitude, bottomRightLatitude, bottomRightLongitude };
            Run("drawGeofence", topLeftLatitude, topLeftLongitude, bottomRightLatitude, bottomRightLongitude);
        }

        private void Run(string function, params object[] args)
        {
            string script = function + "(" + string.Join(",", args.Select(ToJs)) + ");";
            _browser?.ExecuteScriptAsync(script);
            JavascriptExecutedEvent?.Invoke(this, new JavascriptExecutedEventArgs(script));
        }

        private static string ToJs(object value)
        {
            switch (value)
            {
                case null: return "null";
                case string s: return "'" + s.Replace("\\", "\\\\").Replace("'", "\\'").Replace("\r", "").Replace("\n", "\\n") + "'";
                case string[] a: return "[" + string.Join(",", a.Select(ToJs)) + "]";
                case IFormattable f: return f.ToString(null, CultureInfo.InvariantCulture);
                default: return ToJs(value.ToString());
            }
        }
    }
}
