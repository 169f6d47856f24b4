' Stand-in for the DevExpress library: only the members the program calls.
