' Stand-in for the TXTextControl library: only the members the program calls.
