Public Interface INSPlottable
End Interface
