// WebSuite's client-side script (DESIGN.md, "Client script"): the functions that the server code
// calls from its pages, in the three classes that the pages need: A navigation, B the page's own
// messages and confirms, C data that the server reads back. Each page of the site includes it.

// ---- A. Navigation ----

// ---- B. Messages and confirms ----

// ---- C. Data that the server reads back ----
