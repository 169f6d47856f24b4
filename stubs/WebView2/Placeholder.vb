' Stand-in for the WebView2 library: only the members the program calls.
